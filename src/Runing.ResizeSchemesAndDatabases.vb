' Handles the settings screens for image resize schemes and database connections, reading every
' control through GetTaskManageGroup() and persisting through AppData. Resize schemes live in two
' dictionaries, thumbnail sizes and small-picture sizes. The checked radio button decides which of
' them is read, written or listed. RefreshResizeSchemeLists rebuilds the combo boxes from that
' dictionary and then ends in RefreshDatabaseLists. Database entries are validated and tested in
' SubmitConfiguration, which may leave readiness flags and an SQL string in control Tag properties
' for ApplyPendingChanges, and are stored by SaveDatabaseInfo. AppUtilities.ApplicationTitle is
' treated as a comma-split list of address-plus-database keys whose count is checked against
' AppUtilities.RetryCount.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Security.Cryptography
Imports Top.Api
Imports Top.Api.Domain
Imports Top.Api.Request
Imports Top.Api.Response
Imports System.Text

Partial Public Module Runing

#Region "事件 - 窗体 - 主窗体"
    ''' <summary>
    ''' Selects the outer other-settings page before the watermark page inside it, so the text box
    ''' sits on a visible page when Focus is called; Focus does nothing for a control that cannot
    ''' receive focus.
    ''' </summary>
    Private Sub ShowWatermarkTab(ByVal sender As Object, ByVal e As EventArgs)
        GetTaskManageGroup().taskManagementTabControl.SelectedTab = GetTaskManageGroup()._otherSettingsTabPage
        GetTaskManageGroup()._mainTabControl.SelectedTab = GetTaskManageGroup()._imageWatermarkTabPage
        GetTaskManageGroup()._watermarkSchemeTextBox.Focus()
    End Sub

    ''' <summary>
    ''' Asks for Yes/No confirmation with the scheme's combo text in the message, then removes the
    ''' selected key, saves and rebuilds the lists. Nothing happens when no item is selected or the
    ''' answer is No.
    ''' </summary>
    Private Sub DeleteResizeScheme(ByVal sender As Object, ByVal e As EventArgs)
        If GetTaskManageGroup()._resizeSchemeListComboBox.SelectedItem Is Nothing Then
            Exit Sub
        End If
        Dim r = MessageBox.Show(StringTable.GetString(305071040) & GetTaskManageGroup()._resizeSchemeListComboBox.Text & StringTable.GetString(305071023), StringTable.GetString(305071014), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
        If r = Windows.Forms.DialogResult.Yes Then
            If GetTaskManageGroup()._resizeThumbnailRadioButton.Checked = True Then
                ' The radio button picks which dictionary the key is removed from. The combo
                ' must have been filled from that same dictionary, which RefreshResizeSchemeLists
                ' does for whichever radio button is checked.
                Dim item = CType(GetTaskManageGroup()._resizeSchemeListComboBox.SelectedItem, KeyValuePair(Of String, ApplicationData.PictureSize))
                AppData.GetThumbnailSizes().Remove(item.Key)
            Else
                Dim item = CType(GetTaskManageGroup()._resizeSchemeListComboBox.SelectedItem, KeyValuePair(Of String, ApplicationData.PictureSize))
                AppData.GetSmallPictureSizes().Remove(item.Key)
            End If
            ' The removal is persisted at once, and the refresh then rereads the same in-memory
            ' dictionary, so the key disappears from both the shared list and the per-type combo.
            AppData.SaveApplicationData()
            RefreshResizeSchemeLists(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Stores the form values as a PictureSize under the key rule.GetName returns, replacing a
    ''' scheme of the same name in the selected dictionary or adding a new one. Only an empty name
    ''' is rejected; a name made only of spaces passes because the text is not trimmed.
    ''' </summary>
    Private Sub SaveResizeScheme(ByVal sender As Object, ByVal e As EventArgs)
        If GetTaskManageGroup()._resizeSchemeNameTextBox.Text.Length = 0 Then
            MessageBox.Show(StringTable.GetString(305070731), StringTable.GetString(305100479), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            GetTaskManageGroup()._resizeSchemeNameTextBox.Focus()
        Else
            Dim ruleCaption As String = GetTaskManageGroup()._resizeSchemeNameTextBox.Text '标题文本
            Dim ruleType As Boolean = GetTaskManageGroup()._resizeThumbnailRadioButton.Checked '类型标识:True为入库，False为采集
            ' Both candidate points come from the same NumericUpDown value; CInt rounds a
            ' fractional Decimal to the nearest integer, ties to even. IIf evaluates both
            ' arguments anyway, so building both first changes nothing.
            Dim ruleWidth = New Point(CInt(GetTaskManageGroup()._resizePixelNumericUpDown.Value), 0)
            Dim ruleHeight = New Point(0, CInt(GetTaskManageGroup()._resizePixelNumericUpDown.Value))
            ' The scheme type is kept in which coordinate is set. A thumbnail scheme stores the
            ' width in X with Y = 0, and a content-image scheme stores the height in Y with
            ' X = 0. A width of 30 gives Point(30, 0); a height of 40 gives Point(0, 40).
            Dim ruleSize = CType(IIf(ruleType, ruleWidth, ruleHeight), Point)
            Dim rule = New ApplicationData.PictureSize(ruleCaption, ruleSize)
            If GetTaskManageGroup()._resizeThumbnailRadioButton.Checked = True Then '如果是入库规则
                ' Checking ContainsKey first lets a save with an existing name overwrite that
                ' scheme instead of calling Add with a key already present.
                If AppData.GetThumbnailSizes().ContainsKey(rule.GetName) = True Then  '添加/更新入库规则
                    AppData.GetThumbnailSizes()(rule.GetName) = rule
                Else
                    AppData.GetThumbnailSizes().Add(rule.GetName, rule)
                End If

            ElseIf GetTaskManageGroup()._resizeContentImageRadioButton.Checked = True Then  '如果是采集规则

                If AppData.GetSmallPictureSizes().ContainsKey(rule.GetName) = True Then   '添加/更新采集规则
                    AppData.GetSmallPictureSizes()(rule.GetName) = rule
                Else
                    AppData.GetSmallPictureSizes().Add(rule.GetName, rule)
                End If
            End If
            ' Unlike DeleteResizeScheme, the refresh runs before the save; the combos are filled
            ' from the in-memory dictionaries either way.
            RefreshResizeSchemeLists(Nothing, Nothing)
            AppData.SaveApplicationData()
        End If

    End Sub

    ''' <summary>
    ''' Opens the resize page with the thumbnail type preselected; setting Checked to True also
    ''' clears the content-image button when both share a container.
    ''' </summary>
    Private Sub ShowThumbnailResizeTab(ByVal sender As Object, ByVal e As EventArgs)
        GetTaskManageGroup().taskManagementTabControl.SelectedTab = GetTaskManageGroup()._otherSettingsTabPage
        GetTaskManageGroup()._mainTabControl.SelectedTab = GetTaskManageGroup()._resizeImageTabPage
        GetTaskManageGroup()._resizeThumbnailRadioButton.Checked = True
        GetTaskManageGroup()._resizeThumbnailRadioButton.Focus()
    End Sub

    ''' <summary>
    ''' Same as ShowThumbnailResizeTab but preselects the content-image type.
    ''' </summary>
    Private Sub ShowImageResizeTab(ByVal sender As Object, ByVal e As EventArgs)
        GetTaskManageGroup().taskManagementTabControl.SelectedTab = GetTaskManageGroup()._otherSettingsTabPage
        GetTaskManageGroup()._mainTabControl.SelectedTab = GetTaskManageGroup()._resizeImageTabPage
        GetTaskManageGroup()._resizeContentImageRadioButton.Checked = True
        GetTaskManageGroup()._resizeContentImageRadioButton.Focus()
    End Sub

    ''' <summary>
    ''' Copies the selected scheme back into the editor: type from the stored point, pixel count
    ''' from the matching coordinate, then the name. With Point(0, 40) the content-image button is
    ''' checked and the NumericUpDown shows 40.
    ''' </summary>
    Private Sub LoadResizeScheme(ByVal sender As Object, ByVal e As EventArgs)
        If GetTaskManageGroup()._resizeSchemeListComboBox.SelectedItem IsNot Nothing Then
            Dim item = CType(GetTaskManageGroup()._resizeSchemeListComboBox.SelectedItem, KeyValuePair(Of String, ApplicationData.PictureSize))
            Dim c = item.Value
            Dim t = c.Size
            ' Only a positive X marks a thumbnail scheme. X = 0 loads as a content-image scheme
            ' with the height read from Y, and that includes a thumbnail scheme saved with
            ' width 0.
            If t.X > 0 Then
                GetTaskManageGroup()._resizeThumbnailRadioButton.Checked = True '规则类型
                ' Assigning Value throws ArgumentOutOfRangeException when the stored number lies
                ' outside the control's Minimum and Maximum.
                GetTaskManageGroup()._resizePixelNumericUpDown.Value = CType(t.X, Decimal)
            Else
                GetTaskManageGroup()._resizeContentImageRadioButton.Checked = True
                GetTaskManageGroup()._resizePixelNumericUpDown.Value = CType(t.Y, Decimal)
            End If
            GetTaskManageGroup()._resizeSchemeNameTextBox.Text = c.GetName  '规则名称
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the shared scheme list plus the per-type combo for the checked radio button only;
    ''' the other type's combo keeps its earlier items. Entries are added as whole key/value pairs,
    ''' which is why DeleteResizeScheme and LoadResizeScheme cast SelectedItem back to KeyValuePair.
    ''' With neither button checked the shared list ends empty.
    ''' </summary>
    Private Sub RefreshResizeSchemeLists(ByVal sender As Object, ByVal e As EventArgs)
        GetTaskManageGroup()._resizeSchemeListComboBox.Items.Clear()
        If GetTaskManageGroup()._resizeThumbnailRadioButton.Checked = True Then  '如果是入库规则
            GetTaskManageGroup().ThumbnailComboBox.Items.Clear()
            For Each item In AppData.GetThumbnailSizes()  '加入规则项到ComboBox

                GetTaskManageGroup()._resizeSchemeListComboBox.Items.Add(item)
                GetTaskManageGroup().ThumbnailComboBox.Items.Add(item)
            Next
            ' The DisplayMember comes from the string table and names the member of each pair that
            ' is shown as text.
            GetTaskManageGroup().ThumbnailComboBox.DisplayMember = StringTable.GetString(305102166)

            ' SelectedIndex is set only when items exist, because setting index 0 on an empty
            ' combo throws.
            If GetTaskManageGroup().ThumbnailComboBox.Items.Count > 0 Then
                GetTaskManageGroup().ThumbnailComboBox.SelectedIndex = 0
            End If
        ElseIf GetTaskManageGroup()._resizeContentImageRadioButton.Checked = True Then  '如果是采集规则
            GetTaskManageGroup().ResizeImageComboBox.Items.Clear()
            For Each item In AppData.GetSmallPictureSizes()
                GetTaskManageGroup()._resizeSchemeListComboBox.Items.Add(item)
                GetTaskManageGroup().ResizeImageComboBox.Items.Add(item)
            Next

            GetTaskManageGroup().ResizeImageComboBox.DisplayMember = StringTable.GetString(305102166)

            If GetTaskManageGroup().ResizeImageComboBox.Items.Count > 0 Then
                GetTaskManageGroup().ResizeImageComboBox.SelectedIndex = 0
            End If

        End If
        ' On an empty shared list DisplayMember is left as it was and nothing is selected.
        If GetTaskManageGroup()._resizeSchemeListComboBox.Items.Count > 0 Then
            GetTaskManageGroup()._resizeSchemeListComboBox.DisplayMember = StringTable.GetString(305102166)
            GetTaskManageGroup()._resizeSchemeListComboBox.SelectedIndex = 0
        End If
        ' Every resize refresh also rebuilds the three database combos.
        RefreshDatabaseLists()
    End Sub

    ''' <summary>
    ''' Lets RefreshDatabaseLists, which takes no event arguments, run from an event.
    ''' </summary>
    Private Sub RefreshDatabaseListsOnChange(ByVal sender As Object, ByVal e As EventArgs)
        RefreshDatabaseLists()
    End Sub

    ''' <summary>
    ''' The combo's displayed Text, not its SelectedItem, becomes the dictionary key, so removal
    ''' happens only when the shown text equals the stored caption key; RemoveDatabaseByName ignores
    ''' an unknown name.
    ''' </summary>
    Private Sub ConfirmRemoveDatabase(ByVal sender As Object, ByVal e As EventArgs)
        If GetTaskManageGroup().myDatabaseComboBox.SelectedItem Is Nothing Then
            Exit Sub
        End If
        If MessageBox.Show(StringTable.GetString(305071027) & GetTaskManageGroup().myDatabaseComboBox.Text & StringTable.GetString(305070978), StringTable.GetString(305070951), MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) <> DialogResult.OK Then
            Exit Sub
        End If
        RemoveDatabaseByName(GetTaskManageGroup().myDatabaseComboBox.Text)
    End Sub

    ''' <summary>
    ''' Validates the form in order (address, database name, user, website program, settings name),
    ''' each failure showing a message and focusing that control. It then builds a connection
    ''' string, tests it, and either saves the entry, passes a key to SendToForm, or parks the
    ''' result in control Tags for ApplyPendingChanges.
    ''' </summary>
    Private Sub SubmitConfiguration(ByVal sender As Object, ByVal e As EventArgs)
        ' These flags start False and are read only on the TryLoadSettings path.
        Dim baoyouOk, youheiOk, huodaoOk, xiaoliangOk, maizhangOk, paimaiOk As Boolean
        If GetTaskManageGroup().databaseAddressTextBox.Text.Trim.Length > 0 Then
            If GetTaskManageGroup().databaseNameTextBox.Text.Trim.Length > 0 Then
                If GetTaskManageGroup().DatabaseUserTextBox.Text.Trim.Length > 0 Then
                    ' With an empty program box the first part is True and the second reduces to
                    ' the dialog, so the user is asked whether to go on; any answer but Yes
                    ' focuses the box and stops. A non-empty box skips the dialog.
                    If GetTaskManageGroup().websiteProgramComboBox.Text.Trim.Length <= 0 AndAlso (GetTaskManageGroup().websiteProgramComboBox.Text.Trim.Length <> 0 OrElse
                                                                   MessageBox.Show(StringTable.GetString(305070962), StringTable.GetString(305070901), MessageBoxButtons.YesNo,
                                                                                   MessageBoxIcon.Exclamation) <> DialogResult.Yes) Then
                        GetTaskManageGroup().websiteProgramComboBox.Focus()
                        Exit Sub
                    End If
                    If GetTaskManageGroup().databaseSettingsNameTextBox.Text.Trim.Length > 0 Then
                        ' CInt throws InvalidCastException if UserName is not numeric. A value of
                        ' 0 passes only when the address equals a fixed string-table entry;
                        ' otherwise the user is offered a Process.Start of another entry.
                        If CInt(AppUtilities.UserName) <> 0 OrElse GetTaskManageGroup().databaseAddressTextBox.Text.Trim = StringTable.GetString(305102231) Then
                            ' String-table fragments wrap the trimmed address, port, database and
                            ' user, while the password goes in untrimmed, so spaces around it are
                            ' kept. Convert.ToInt32 rounds the port's Decimal value.
                            Dim connStr = StringTable.GetString(305088626) & GetTaskManageGroup().databaseAddressTextBox.Text.Trim & StringTable.GetString(305088595) &
                                           CStr(Convert.ToInt32(GetTaskManageGroup().databasePortNumericUpDown.Value)) & StringTable.GetString(305088580)
                            connStr = connStr & GetTaskManageGroup().databaseNameTextBox.Text.Trim & StringTable.GetString(305088550)
                            connStr = connStr & GetTaskManageGroup().DatabaseUserTextBox.Text.Trim & StringTable.GetString(305088570) & GetTaskManageGroup().databasePasswordTextBox.Text &
                                       StringTable.GetString(305088526)
                            ' sqlString stays empty unless TryLoadSettings changes it, so the
                            ' other branch later saves with an empty SQL string.
                            Dim sqlString = String.Empty
                            If GetTaskManageGroup().websiteProgramComboBox.SelectedItem = StringTable.GetString(305073327) Then
                                ' sqlString and the six flags are read after this call, so what
                                ' they hold afterwards decides the path; on False, sqlString goes
                                ' into the error message.
                                If TryLoadSettings(GetTaskManageGroup().databaseNameTextBox.Text.Trim, connStr, sqlString, baoyouOk, youheiOk, huodaoOk, xiaoliangOk, maizhangOk, paimaiOk) Then
                                    ' The key is the trimmed address and database name joined by a
                                    ' string-table separator; SaveDatabaseInfo builds its key from
                                    ' the same parts, so a saved database is found here next time.
                                    Dim fullSqlString = GetTaskManageGroup().databaseAddressTextBox.Text.Trim & StringTable.GetString(305088618) &
                                                        GetTaskManageGroup().databaseNameTextBox.Text.Trim
                                    Dim bases = New List(Of String)
                                    ' Splitting an empty ApplicationTitle gives one empty element,
                                    ' not an empty list.
                                    bases.AddRange(AppUtilities.ApplicationTitle.Split(","c))
                                    If Not bases.Contains(fullSqlString) Then
                                        ' A single empty element counts as no entries, so the
                                        ' limit applies only once real keys exist. With RetryCount
                                        ' 3 and title "a,b,c", Count is 3 and the new key is
                                        ' refused; with an empty title Count is 1 but bases(0) is
                                        ' empty, so it goes through.
                                        If (bases.Count <> 1 OrElse bases(0) <> String.Empty) _
                                                AndAlso bases.Count >= AppUtilities.RetryCount Then
                                            MessageBox.Show(StringTable.GetString(305073297), StringTable.GetString(305070901), MessageBoxButtons.OK,
                                                            MessageBoxIcon.Information)
                                        Else
                                            ' readiness(0) is the AND of all six flags and
                                            ' readiness(1) to readiness(6) copy them one by one;
                                            ' ApplyPendingChanges reads only element 0.
                                            Dim readiness As Boolean() = New Boolean() _
                                                                  {
                                                                      baoyouOk AndAlso youheiOk AndAlso huodaoOk AndAlso xiaoliangOk AndAlso maizhangOk AndAlso paimaiOk,
                                                                      baoyouOk, youheiOk, huodaoOk, xiaoliangOk, maizhangOk, paimaiOk
                                                                  }
                                            ' Both Tags are set before SendToForm so that a later
                                            ' ApplyPendingChanges finds them; nothing is saved on
                                            ' this path.
                                            GetTaskManageGroup().DatabaseUserTextBox.Tag = readiness
                                            GetTaskManageGroup().websiteProgramComboBox.Tag = sqlString

                                            If SendToForm(StringTable.GetString(305073313) & fullSqlString) = False Then
                                                MessageBox.Show(StringTable.GetString(305073332), StringTable.GetString(305070901), MessageBoxButtons.OK,
                                                                MessageBoxIcon.Information)
                                            End If
                                        End If
                                    Else
                                        ' For a key already listed, all six flags True saves the
                                        ' entry straight away; otherwise the user chooses between
                                        ' running OnSaveSettingsClick and only keeping the state
                                        ' in the Tags.
                                        If baoyouOk AndAlso
                                           youheiOk AndAlso
                                           huodaoOk AndAlso
                                           xiaoliangOk AndAlso
                                           maizhangOk AndAlso
                                           paimaiOk Then
                                            MessageBox.Show(StringTable.GetString(305073180), StringTable.GetString(305070901), MessageBoxButtons.OK,
                                                            MessageBoxIcon.Information)
                                            SaveDatabaseInfo(sqlString)
                                        Else
                                            ' The program box is re-enabled before the question,
                                            ' whichever way it is answered.
                                            GetTaskManageGroup().websiteProgramComboBox.Enabled = True
                                            ' sqlString appears twice in the message, between
                                            ' three string-table fragments.
                                            Dim messageParts = {
                                                        StringTable.GetString(305073643), sqlString, StringTable.GetString(305073606), sqlString, StringTable.GetString(305073599)
                                                    }
                                            If MessageBox.Show(String.Concat(messageParts), StringTable.GetString(305070901), MessageBoxButtons.YesNo,
                                                               MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                                                Dim readiness As Boolean() = New Boolean() _
                                                                      {
                                                                          baoyouOk AndAlso youheiOk AndAlso huodaoOk AndAlso xiaoliangOk AndAlso maizhangOk AndAlso paimaiOk,
                                                                          baoyouOk, youheiOk, huodaoOk, xiaoliangOk, maizhangOk, paimaiOk
                                                                      }
                                                GetTaskManageGroup().DatabaseUserTextBox.Tag = readiness

                                                GetTaskManageGroup().websiteProgramComboBox.Tag = sqlString
                                                OnSaveSettingsClick(Nothing, Nothing)
                                            Else
                                                ' Even on No the readiness flags and SQL string stay
                                                ' in the Tags, so a later ApplyPendingChanges can
                                                ' still act on them.
                                                Dim readiness As Boolean() = New Boolean() _
                                                                      {
                                                                          baoyouOk AndAlso youheiOk AndAlso huodaoOk AndAlso xiaoliangOk AndAlso maizhangOk AndAlso paimaiOk,
                                                                          baoyouOk, youheiOk, huodaoOk, xiaoliangOk, maizhangOk, paimaiOk
                                                                      }
                                                GetTaskManageGroup().DatabaseUserTextBox.Tag = readiness

                                                GetTaskManageGroup().websiteProgramComboBox.Tag = sqlString
                                                MessageBox.Show(StringTable.GetString(305073528), StringTable.GetString(305070901), MessageBoxButtons.OK,
                                                                MessageBoxIcon.Information)
                                            End If
                                        End If
                                    End If
                                Else
                                    MessageBox.Show(StringTable.GetString(305073419) & sqlString & StringTable.GetString(305073430), StringTable.GetString(305070901), MessageBoxButtons.OK,
                                                    MessageBoxIcon.Exclamation)
                                End If
                            Else
                                Dim fullSqlString = String.Empty
                                ' Other programs go through TryConnect instead; its third argument
                                ' feeds only the error message, and the saved SQL string stays
                                ' empty.
                                If TryConnect(GetTaskManageGroup().databaseNameTextBox.Text.Trim, connStr, fullSqlString) = True Then
                                    ' Same key and limit check as the TryLoadSettings branch, but
                                    ' no readiness Tags are set before SendToForm.
                                    Dim bi = GetTaskManageGroup().databaseAddressTextBox.Text.Trim & StringTable.GetString(305088618) & GetTaskManageGroup().databaseNameTextBox.Text.Trim
                                    Dim bases = New List(Of String)
                                    bases.AddRange(AppUtilities.ApplicationTitle.Split(","c))

                                    If bases.Contains(bi) = False Then
                                        If (bases.Count <> 1 OrElse bases(0) <> String.Empty) _
                                                AndAlso bases.Count >= AppUtilities.RetryCount Then
                                            MessageBox.Show(StringTable.GetString(305073297), StringTable.GetString(305070901), MessageBoxButtons.OK,
                                                            MessageBoxIcon.Information)
                                        Else
                                            If SendToForm(StringTable.GetString(305073313) & bi) = False Then
                                                MessageBox.Show(StringTable.GetString(305073332), StringTable.GetString(305070901), MessageBoxButtons.OK,
                                                                MessageBoxIcon.Information)
                                            End If
                                        End If
                                    Else
                                        MessageBox.Show(StringTable.GetString(305073180), StringTable.GetString(305070901), MessageBoxButtons.OK,
                                                        MessageBoxIcon.Information)
                                        SaveDatabaseInfo(sqlString)
                                    End If
                                Else
                                    MessageBox.Show(StringTable.GetString(305073419) & fullSqlString & StringTable.GetString(305073430), StringTable.GetString(305070901), MessageBoxButtons.OK,
                                                    MessageBoxIcon.Exclamation)
                                End If
                            End If
                        Else
                            If MessageBox.Show(StringTable.GetString(305070854), StringTable.GetString(305087969), MessageBoxButtons.YesNo,
                                               MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                                Process.Start(StringTable.GetString(305092902))
                            End If
                        End If
                    Else
                        MessageBox.Show(StringTable.GetString(305073909), StringTable.GetString(305070901), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        GetTaskManageGroup().databaseSettingsNameTextBox.Focus()
                    End If
                Else
                    MessageBox.Show(StringTable.GetString(305073886), StringTable.GetString(305070901), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    GetTaskManageGroup().DatabaseUserTextBox.Focus()
                End If
            Else
                MessageBox.Show(StringTable.GetString(305073829), StringTable.GetString(305070901), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                GetTaskManageGroup().databaseNameTextBox.Focus()
            End If
        Else
            MessageBox.Show(StringTable.GetString(305073806), StringTable.GetString(305070901), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            GetTaskManageGroup().databaseAddressTextBox.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Starts the background load only when the box is checked and its Tag is still Nothing; any
    ''' non-Nothing Tag suppresses it, and unchecking does nothing.
    ''' </summary>
    Private Sub OnAutoLoadChecked(ByVal sender As Object, ByVal e As EventArgs)
        If GetTaskManageGroup().配置_数据库窗体_自动加载.Checked AndAlso GetTaskManageGroup().配置_数据库窗体_自动加载.Tag Is Nothing Then
            StartBackgroundLoad(GetTaskManageGroup().DatabaseComboBox, Nothing)
        End If
    End Sub

#End Region
#Region "函数"

    ''' <summary>
    ''' Finishes what SubmitConfiguration left in the Tags. For the same program entry that routes
    ''' SubmitConfiguration to TryLoadSettings, it takes the SQL string from the program combo's Tag
    ''' and the combined flag from element 0 of the user box's Tag; any other program is saved at
    ''' once with an empty SQL string.
    ''' </summary>
    Private Sub ApplyPendingChanges()
        Dim isReady As Boolean
        Dim sqlString As String
        If GetTaskManageGroup().websiteProgramComboBox.SelectedItem = StringTable.GetString(305073327) Then
            sqlString = CStr(GetTaskManageGroup().websiteProgramComboBox.Tag)
            ' The flag is read before the Nothing check on sqlString, so the user box's Tag must
            ' already hold a Boolean array when this runs.
            isReady = DirectCast(GetTaskManageGroup().DatabaseUserTextBox.Tag, Boolean())(0)
            If sqlString IsNot Nothing Then
                If isReady Then
                    MessageBox.Show(StringTable.GetString(305073180), StringTable.GetString(305070901), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    SaveDatabaseInfo(sqlString)
                Else
                    GetTaskManageGroup().websiteProgramComboBox.Enabled = True
                    If MessageBox.Show(StringTable.GetString(305073643) & sqlString & StringTable.GetString(305073606) & sqlString & StringTable.GetString(305073599), StringTable.GetString(305070901), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                        ' The Tag gets back the value it already held; OnSaveSettingsClick is then
                        ' called directly with Nothing arguments.
                        GetTaskManageGroup().websiteProgramComboBox.Tag = sqlString
                        OnSaveSettingsClick(Nothing, Nothing)
                    Else
                        GetTaskManageGroup().websiteProgramComboBox.Tag = sqlString
                        MessageBox.Show(StringTable.GetString(305073528), StringTable.GetString(305070901), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Else
                MessageBox.Show(StringTable.GetString(305073815), StringTable.GetString(305070901), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show(StringTable.GetString(305073180), StringTable.GetString(305070901), MessageBoxButtons.OK, MessageBoxIcon.Information)
            SaveDatabaseInfo(String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Prefixes the message with a string-table entry and shows it as information under the caption
    ''' entry used throughout this module.
    ''' </summary>
    Private Sub ShowInfoMessage(ByVal message As String)
        MessageBox.Show(StringTable.GetString(305073732) & message, StringTable.GetString(305070901), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Adds or replaces a MySql DataBaseInfo built from the current form, keyed by the trimmed
    ''' settings name, saves, then records its address-plus-database key in ApplicationTitle and
    ''' refreshes the database combos. sqlString is stored as given, empty included.
    ''' </summary>
    Private Sub SaveDatabaseInfo(ByVal sqlString As String)
        Dim caption As String = GetTaskManageGroup().databaseSettingsNameTextBox.Text.Trim
        ' The port passes through Convert.ToInt32 and CStr, so a value of 3306 is stored as the
        ' string "3306".
        Dim info As New ApplicationData.DataBaseInfo(GetTaskManageGroup().databaseSettingsNameTextBox.Text.Trim, GetTaskManageGroup().databaseAddressTextBox.Text.Trim, CStr(Convert.ToInt32(GetTaskManageGroup().databasePortNumericUpDown.Value)), GetTaskManageGroup().databaseNameTextBox.Text.Trim, GetTaskManageGroup().DatabaseUserTextBox.Text.Trim, GetTaskManageGroup().databasePasswordTextBox.Text, sqlString, ApplicationData.DataType.MySql)
        Dim key As String
        Dim bases As List(Of String)
        If AppData.GetDataBaseInfos().ContainsKey(caption) Then
            AppData.GetDataBaseInfos()(caption) = info
        Else
            AppData.GetDataBaseInfos().Add(info.Caption, info)
        End If
        AppData.SaveApplicationData()
        bases = New List(Of String)
        bases.AddRange(AppUtilities.ApplicationTitle.Split(","c))
        key = info.Address & StringTable.GetString(305088618) & info.DataBase
        ' The key is appended only once. The list is read by splitting on a comma but written with
        ' a string-table separator, so that entry must be a comma for later splits to tell the
        ' keys apart. An empty title splits to {""}, adding the key gives {"", key}, and the join
        ' puts the separator before the key.
        If Not bases.Contains(key) Then
            bases.Add(key)
            AppUtilities.ApplicationTitle = Join(bases.ToArray(), StringTable.GetString(305089496))
        End If
        RefreshDatabaseLists()
    End Sub

    ''' <summary>
    ''' Removes, saves and refreshes only when the caption exists; an unknown caption leaves the
    ''' data and the combos untouched.
    ''' </summary>
    Private Sub RemoveDatabaseByName(ByVal caption As String)
        If AppData.GetDataBaseInfos().ContainsKey(caption) Then
            AppData.GetDataBaseInfos().Remove(caption)
            AppData.SaveApplicationData()
            RefreshDatabaseLists()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the three database combos from one dictionary while keeping the position selected
    ''' in myDatabaseComboBox.
    ''' </summary>
    Private Sub RefreshDatabaseLists()
        Dim index As Integer = 0
        ' No selection (-1) and index 0 both restore as 0.
        If GetTaskManageGroup().myDatabaseComboBox.SelectedIndex > 0 Then
            index = GetTaskManageGroup().myDatabaseComboBox.SelectedIndex
        End If
        GetTaskManageGroup().myDatabaseComboBox.Items.Clear()
        GetTaskManageGroup().DatabaseComboBox.Items.Clear()
        GetTaskManageGroup().advancedUploadMyDatabaseComboBox.Items.Clear()
        For Each item In AppData.GetDataBaseInfos()
            GetTaskManageGroup().myDatabaseComboBox.Items.Add(item)
            GetTaskManageGroup().DatabaseComboBox.Items.Add(item)
            GetTaskManageGroup().advancedUploadMyDatabaseComboBox.Items.Add(item)
        Next
        If GetTaskManageGroup().myDatabaseComboBox.Items.Count > 0 Then
            ' The old index is reused while it is still in range, else 0. With index 3 and three
            ' entries left, Count - 1 is 2, less than 3, so entry 0 is selected.
            GetTaskManageGroup().myDatabaseComboBox.SelectedIndex = CInt(IIf(GetTaskManageGroup().myDatabaseComboBox.Items.Count - 1 >= index, index, 0))
        End If
        If GetTaskManageGroup().DatabaseComboBox.Items.Count > 0 Then
            GetTaskManageGroup().DatabaseComboBox.SelectedIndex = CInt(IIf(GetTaskManageGroup().DatabaseComboBox.Items.Count - 1 >= index, index, 0))
        End If
        If GetTaskManageGroup().advancedUploadMyDatabaseComboBox.Items.Count > 0 Then
            GetTaskManageGroup().advancedUploadMyDatabaseComboBox.SelectedIndex = CInt(IIf(GetTaskManageGroup().advancedUploadMyDatabaseComboBox.Items.Count - 1 >= index, index, 0))
        End If
        ' DisplayMember is set after the items and selection, from the same string-table entry the
        ' resize combos use.
        GetTaskManageGroup().myDatabaseComboBox.DisplayMember = StringTable.GetString(305102166)
        GetTaskManageGroup().DatabaseComboBox.DisplayMember = StringTable.GetString(305102166)
        GetTaskManageGroup().advancedUploadMyDatabaseComboBox.DisplayMember = StringTable.GetString(305102166)
    End Sub

#End Region

End Module
