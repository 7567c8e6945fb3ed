' Checks the task editor form, records settings in the selected site database, builds an UpRules
' object and an AcquisitionTask from the controls, and stores the task in the shared Tasks
' dictionary and the task grids. OnSaveTaskClick runs in stages. First come UI checks, each of
' which ends the handler with a message box. Then come reads and writes through
' AppUtilities.QueryTable and AppUtilities.ExecuteScript, then the rules and the task are put
' together. Last, a task with the same name is replaced, or new grid rows are added. All form
' state is read through GetTaskManageGroup(), and one outer catch reports the exception message
' together with the current FormStep through SendToForm.
Option Strict Off
Option Explicit On

Imports Top.Api
Imports Top.Api.Response
Imports Top.Api.Request
Imports System
Imports System.IO

Imports System.Threading
Imports System.Text
Imports MySql.Data.MySqlClient
Imports System.Management
Partial Public Module Runing

    ''' <summary>
    ''' The signature matches the standard EventHandler shape, so it can be attached to a button's
    ''' Click event. A return before the dictionary step never adds an entry for the new task to
    ''' Tasks. Database writes made before such a return are not undone.
    ''' </summary>
    Private Sub OnSaveTaskClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' This check runs before the Try. If UserName is not numeric, the exception from CInt is
        ' not reported through SendToForm. The check limits the count only when
        ' CInt(AppUtilities.UserName) is 0 and Tasks already holds three or more entries.
        If CInt(AppUtilities.UserName) = 0 AndAlso Tasks IsNot Nothing AndAlso Tasks.Count >= 3 Then
            If MessageBox.Show(StringTable.GetString(305073705), StringTable.GetString(305087969), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                ' Process.Start passes the string to the operating system shell, which opens it
                ' with whatever handler is registered for it.
                System.Diagnostics.Process.Start(StringTable.GetString(305092902))
            End If

            ' The handler exits whether the user answers Yes or No, so no task is saved on this
            ' path.
            Exit Sub
        End If

        ' FormStep records how far the handler got. The Catch at the end puts it in the error text, so
        ' an exception can be traced to a stage. Raise it as steps are added, and keep its values
        ' in step order.
        Dim FormStep As Integer = 0
        ' Everything from here down runs inside one Try. Any exception that the inner checks do
        ' not catch ends in the final Catch, which reports the current FormStep value.
        Try
            ' Off-site collection needs a link, and its host must belong to the site chosen in
            ' CollectionSiteComboBox.
            If GetTaskManageGroup().taobaoOffSiteRadioButton.Checked Then
                ' Text that is only whitespace is rejected here. The untrimmed text read next is
                ' the text that is parsed and later stored by SetUrl.
                If (GetTaskManageGroup().collectionLinkTextBox.Text.Trim.Length = 0) Then
                    MessageBox.Show(StringTable.GetString(305074164), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                Dim TopUrl As String = GetTaskManageGroup().collectionLinkTextBox.Text
                Dim tUri As Uri
                Try
                    ' The Uri constructor throws on text that is not an absolute URI, and the
                    ' Catch below reports that. Authority includes a non-default port, so a URL with an
                    ' explicit port fails the host comparison.
                    tUri = New Uri(TopUrl)
                    ' Each case pairs a site name with the host string that the link must carry.
                    ' Any other selected item falls to Case Else and stops the save.
                    Select Case GetTaskManageGroup().CollectionSiteComboBox.SelectedItem
                        Case Is = StringTable.GetString(305102183)
                            ' The host must equal the expected string as a whole. A different
                            ' subdomain or extra label on the same domain fails.
                            If (tUri.Authority <> StringTable.GetString(305074094)) Then
                                MessageBox.Show(StringTable.GetString(305074103), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If
                        Case Is = StringTable.GetString(305102204)
                            If (tUri.Authority <> StringTable.GetString(305073996)) Then
                                MessageBox.Show(StringTable.GetString(305074004), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If
                        Case Is = StringTable.GetString(305102718)
                            If (tUri.Authority <> StringTable.GetString(305072357)) Then
                                MessageBox.Show(StringTable.GetString(305072335), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If
                        Case Else
                            MessageBox.Show(StringTable.GetString(305072260), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                    End Select
                Catch ex As Exception
                    ' This Catch handles both a Uri parse failure and any other exception raised
                    ' in the Select, and it shows the same message for either.
                    MessageBox.Show(StringTable.GetString(305072207), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try
            End If

            ' A picture folder is needed only when images are downloaded. SetPicLocation later
            ' stores an empty string when downloading is off.
            If GetTaskManageGroup().downloadImagesCheckBox.Checked AndAlso GetTaskManageGroup().imageSaveTextBox.Text.Trim.Length = 0 Then
                MessageBox.Show(StringTable.GetString(305072170), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Scheduled collection needs at least one time in the list. Every entry is parsed as a
            ' date near the end of the handler.
            If GetTaskManageGroup().scheduledCollectionCheckBox.Checked AndAlso GetTaskManageGroup().specifiedTimesListBox.Items.Count = 0 Then
                MessageBox.Show(StringTable.GetString(305072141), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GetTaskManageGroup().imageSaveTextBox.Focus()
                Exit Sub
            End If

            ' The data folder is always required, whichever collection mode is chosen.
            If GetTaskManageGroup().dataSaveTextBox.Text.Trim.Length = 0 Then
                MessageBox.Show(StringTable.GetString(305072588), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GetTaskManageGroup().dataSaveTextBox.Focus()
                Exit Sub
            End If

            ' A selection is required even for secondary storage, because the UpRules constructor
            ' further down reads the Key of this item.
            If GetTaskManageGroup().DatabaseComboBox.SelectedItem Is Nothing Then
                MessageBox.Show(StringTable.GetString(305072559), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' The combo items are key/value pairs of name and DataBaseInfo. The Value may be
            ' Nothing; that is checked below only when it is used without secondary storage.
            Dim oldDateInfo As Runing.ApplicationData.DataBaseInfo = CType(GetTaskManageGroup().DatabaseComboBox.SelectedItem, KeyValuePair(Of String, Runing.ApplicationData.DataBaseInfo)).Value

            '判断公共类表中是否已存在同样的库
            If Not GetTaskManageGroup().enableAdvancedUploadCheckBox.Checked Then
                ' oldDateInfo supplies ConnStr and TablePrefix only on paths where
                ' enableAdvancedUploadCheckBox is unchecked. Those are the same paths on which
                ' this null check runs.
                If oldDateInfo Is Nothing Then
                    MessageBox.Show(StringTable.GetString(305072562), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                ' The allowed databases come from AppUtilities.ApplicationTitle split on commas.
                ' List.Contains uses exact, case-sensitive string equality, so a space after a
                ' comma becomes part of the next entry, and that entry then matches no CurrentDb.
                Dim DbFolder As New List(Of String)
                DbFolder.AddRange(AppUtilities.ApplicationTitle.Split(","c))
                ' The key is formed as Address, then a fixed separator string, then the database
                ' name. It must equal one whole entry of the list.
                Dim CurrentDb As String = oldDateInfo.Address & StringTable.GetString(305088618) & oldDateInfo.DataBase
                If Not DbFolder.Contains(CurrentDb) Then
                    MessageBox.Show(StringTable.GetString(305072483), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

            End If

            '二次库
            If GetTaskManageGroup().UploadApiConversionRadioButton.Checked Then
                If GetTaskManageGroup().AppKeyTextBox.Text.Trim.Length = 0 Then
                    MessageBox.Show(StringTable.GetString(305072466), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                If GetTaskManageGroup().AppSecretTextBox.Text.Trim.Length = 0 Then
                    MessageBox.Show(StringTable.GetString(305072433), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            Else
                If GetTaskManageGroup().tableNameTextBox.Text.Trim.Length = 0 Then
                    MessageBox.Show(StringTable.GetString(305072874), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ' Substring takes the last two characters of the trimmed name. A one-character
                ' name makes the start index -1. That throws ArgumentOutOfRangeException into the
                ' outer catch while FormStep is still 0.
                If GetTaskManageGroup().tableNameTextBox.Text.Trim.Contains(StringTable.GetString(305072847)) OrElse GetTaskManageGroup().tableNameTextBox.Text.Trim.Substring(GetTaskManageGroup().tableNameTextBox.Text.Trim.Length - 2, 2) = StringTable.GetString(305072837) Then
                    MessageBox.Show(StringTable.GetString(305072860), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If

            ' The internal-link table name is read with CStr(SelectedItem) in the rules block, so
            ' a checked box needs a selection.
            If GetTaskManageGroup().AddInternalLinkCheckBox.Checked AndAlso GetTaskManageGroup().AddInternalLinkComboBox.SelectedItem Is Nothing Then
                MessageBox.Show(StringTable.GetString(305072825), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' The tag list is read from AddTagComboBox.SelectedItem in the rules block, so a
            ' checked box needs a selection.
            If GetTaskManageGroup().AddTagCheckBox.Checked AndAlso GetTaskManageGroup().AddTagComboBox.SelectedItem Is Nothing Then
                MessageBox.Show(StringTable.GetString(305072760), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' A thumbnail needs a chosen size preset, whose Key is passed to SetThumbnailPreset.
            If GetTaskManageGroup().ThumbnailCheckBox.Checked AndAlso GetTaskManageGroup().ThumbnailComboBox.SelectedItem Is Nothing Then
                MessageBox.Show(StringTable.GetString(305072695), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' B2C, sort type and credit filters all require downloadImagesCheckBox. For sort type and credit, this
            ' dependency is checked before their selection.
            If GetTaskManageGroup().ThumbnailCheckBox.Checked AndAlso Not GetTaskManageGroup().downloadImagesCheckBox.Checked Then
                ' Thumbnails are made from downloaded images, so downloading must be on as well.
                MessageBox.Show(StringTable.GetString(305073138), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Resizing also works on downloaded images, so this option is tied to
            ' downloadImagesCheckBox like the thumbnail option above.
            If GetTaskManageGroup().ResizeImageCheckBox.Checked AndAlso Not GetTaskManageGroup().downloadImagesCheckBox.Checked Then
                MessageBox.Show(StringTable.GetString(305073035), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' A watermark is likewise applied only to downloaded images.
            If GetTaskManageGroup().ImageWatermarkCheckBox.Checked AndAlso Not GetTaskManageGroup().downloadImagesCheckBox.Checked Then
                MessageBox.Show(StringTable.GetString(305072966), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' With the watermark enabled, a preset must be chosen, because its Key is passed to
            ' SetWatermarkPreset.
            If GetTaskManageGroup().ImageWatermarkCheckBox.Checked AndAlso GetTaskManageGroup().ImageWatermarkComboBox.SelectedItem Is Nothing Then
                MessageBox.Show(StringTable.GetString(305072927), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' With resizing enabled, a size preset must be chosen, because its Key is passed to
            ' SetSmallPicturePreset.
            If GetTaskManageGroup().ResizeImageCheckBox.Checked AndAlso GetTaskManageGroup().ResizeImageComboBox.SelectedItem Is Nothing Then
                MessageBox.Show(StringTable.GetString(305083610), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If GetTaskManageGroup().EnableFtpUploadCheckBox.Checked Then
                ' Only the server and the user name are required. The password and port are passed
                ' on as entered.
                If GetTaskManageGroup().FtpServerTextBox.Text.Trim.Length = 0 OrElse GetTaskManageGroup().FtpUsernameTextBox.Text.Trim.Length = 0 Then
                    MessageBox.Show(StringTable.GetString(305083539), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If

            ' The trimmed name becomes the task's Caption, which is the key in Tasks. Saving under
            ' a name that already exists replaces that task instead of adding a second one.
            If GetTaskManageGroup()._taskNameTextBox.Text.Trim.Length = 0 Then
                MessageBox.Show(StringTable.GetString(305083424), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GetTaskManageGroup()._taskNameTextBox.Focus()
                Exit Sub
            End If

            ' From this point, FormStep values mark the database and assembly stages that the
            ' final catch reports.
            FormStep = 1
            Dim ErrStr As String = String.Empty
            Dim StrSql As String
            Dim DataTab As DataTable

            ' Database writes start here, before several later checks (sort field, API categories
            ' and others). If one of those checks exits, the key, secret or table name stays stored in the site
            ' database.
            If Not GetTaskManageGroup().enableAdvancedUploadCheckBox.Checked AndAlso GetTaskManageGroup().UploadApiConversionRadioButton.Checked Then
                ' The table prefix from the selected database goes into a query whose text comes
                ' from the string table. Whether it returns rows decides between inserting new
                ' settings rows and checking the existing ones.
                StrSql = StringTable.GetString(305083403) & oldDateInfo.TablePrefix & StringTable.GetString(305083878)
                DataTab = AppUtilities.QueryTable(oldDateInfo.ConnStr, StrSql, ErrStr)
                FormStep = 2
                ' A non-empty ErrStr after QueryTable is treated as failure. ErrStr starts as
                ' String.Empty, so only this call can set it here.
                If ErrStr.Length > 0 Then
                    MessageBox.Show(StringTable.GetString(305083808), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ' With no rows stored yet, new ids are taken from a second query and the key and
                ' secret are inserted.
                If DataTab.Rows.Count = 0 Then
                    StrSql = StringTable.GetString(305083795) & oldDateInfo.TablePrefix & StringTable.GetString(305083762)
                    DataTab = AppUtilities.QueryTable(oldDateInfo.ConnStr, StrSql, ErrStr)
                    If ErrStr.Length > 0 Then
                        MessageBox.Show(StringTable.GetString(305083808), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    FormStep = 3
                    ' No rows gives id 1. Otherwise the first cell plus one is used. If that cell
                    ' holds DBNull, CInt throws and the catch reports FormStep 3.
                    Dim NewId As Integer = If(DataTab.Rows.Count = 0, 1, CInt(DataTab.Rows(0)(0)) + 1)
                    ' The key row gets NewId and the secret row gets NewId + 1, so a returned 7
                    ' stores the key under 8 and the secret under 9. Both values pass through
                    ' MySqlHelper.EscapeString before they are joined into the statement text.
                    StrSql = StringTable.GetString(305074339) & oldDateInfo.TablePrefix & StringTable.GetString(305083714) & CStr(NewId) & StringTable.GetString(305083651) & MySqlHelper.EscapeString(GetTaskManageGroup().AppKeyTextBox.Text.Trim) & StringTable.GetString(305084068) & oldDateInfo.TablePrefix & StringTable.GetString(305083714) & CStr(NewId + 1) & StringTable.GetString(305084044) & MySqlHelper.EscapeString(GetTaskManageGroup().AppSecretTextBox.Text.Trim) & StringTable.GetString(305074528)
                    FormStep = 4
                    ' ExecuteScript reports success as a Boolean. False stops the save without any
                    ' later writes.
                    If Not AppUtilities.ExecuteScript(oldDateInfo.ConnStr, StrSql, ErrStr) Then
                        MessageBox.Show(StringTable.GetString(305083808), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                Else
                    FormStep = 5
                    ' A filter expression from the string table selects the stored key row, and
                    ' only the first match is compared.
                    Dim KeyRows() As DataRow = DataTab.Select(StringTable.GetString(305083937))
                    If KeyRows.Length > 0 Then
                        ' Only the stored key is compared with the form. When the key is
                        ' unchanged, a different secret in the form does not trigger this update.
                        If KeyRows(0)(StringTable.GetString(305083910)) <> GetTaskManageGroup().AppKeyTextBox.Text.Trim Then
                            ' Yes overwrites both the key and the secret in one script. No shows a
                            ' message and stops the save, leaving the stored values as they were.
                            If MessageBox.Show(StringTable.GetString(305083930), StringTable.GetString(305074141), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                                StrSql = StringTable.GetString(305077459) & oldDateInfo.TablePrefix & StringTable.GetString(305084349) & MySqlHelper.EscapeString(GetTaskManageGroup().AppKeyTextBox.Text.Trim) & StringTable.GetString(305084289) & oldDateInfo.TablePrefix & StringTable.GetString(305084349) & MySqlHelper.EscapeString(GetTaskManageGroup().AppSecretTextBox.Text.Trim) & StringTable.GetString(305084276)
                                If Not AppUtilities.ExecuteScript(oldDateInfo.ConnStr, StrSql, ErrStr) Then
                                    MessageBox.Show(StringTable.GetString(305083808), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Exit Sub
                                End If
                            Else
                                MessageBox.Show(StringTable.GetString(305084206), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Else
                ' For a main-table upload without secondary storage, the table name gets the same
                ' insert-or-confirm treatment as the key and secret.
                If Not GetTaskManageGroup().enableAdvancedUploadCheckBox.Checked AndAlso GetTaskManageGroup().mainTableCheckBox.Checked Then
                    StrSql = StringTable.GetString(305083403) & oldDateInfo.TablePrefix & StringTable.GetString(305084189)
                    ' The same prefix-based query shape is used with a different suffix from the
                    ' string table, to look up the stored table-name row.
                    DataTab = AppUtilities.QueryTable(oldDateInfo.ConnStr, StrSql, ErrStr)
                    FormStep = 2
                    If ErrStr.Length > 0 Then
                        MessageBox.Show(StringTable.GetString(305083808), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    If DataTab.Rows.Count = 0 Then
                        StrSql = StringTable.GetString(305083795) & oldDateInfo.TablePrefix & StringTable.GetString(305083762)
                        DataTab = AppUtilities.QueryTable(oldDateInfo.ConnStr, StrSql, ErrStr)
                        If ErrStr.Length > 0 Then
                            MessageBox.Show(StringTable.GetString(305083808), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        End If
                        FormStep = 3
                        Dim NewId As Integer = If(DataTab.Rows.Count = 0, 1, CInt(DataTab.Rows(0)(0)) + 1)
                        ' The table name goes in under a new id, computed as for the key and secret
                        ' above. If the query returns 7, the row gets 8.
                        StrSql = StringTable.GetString(305074339) & oldDateInfo.TablePrefix & StringTable.GetString(305083714) & CStr(NewId) & StringTable.GetString(305082613) & MySqlHelper.EscapeString(GetTaskManageGroup().tableNameTextBox.Text.Trim) & StringTable.GetString(305074528)
                        FormStep = 4
                        If Not AppUtilities.ExecuteScript(oldDateInfo.ConnStr, StrSql, ErrStr) Then
                            MessageBox.Show(StringTable.GetString(305083808), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        End If
                    Else
                        FormStep = 5
                        ' A filter from the string table picks the stored table-name row, and only
                        ' its first match is compared with the form.
                        Dim TableRows() As DataRow = DataTab.Select(StringTable.GetString(305082500))
                        If TableRows.Length > 0 Then
                            ' Same rule as for the app key above, for the main table name: a
                            ' different stored name needs the user's consent to overwrite, and a refusal stops the task.
                            If TableRows(0)(StringTable.GetString(305083910)) <> GetTaskManageGroup().tableNameTextBox.Text.Trim Then
                                If MessageBox.Show(StringTable.GetString(305082476), StringTable.GetString(305074141), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                                    StrSql = StringTable.GetString(305077459) & oldDateInfo.TablePrefix & StringTable.GetString(305084349) & MySqlHelper.EscapeString(GetTaskManageGroup().tableNameTextBox.Text.Trim) & StringTable.GetString(305082425)
                                    If Not AppUtilities.ExecuteScript(oldDateInfo.ConnStr, StrSql, ErrStr) Then
                                        MessageBox.Show(StringTable.GetString(305083808), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        Exit Sub
                                    End If
                                Else
                                    MessageBox.Show(StringTable.GetString(305082393), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' ItemTable stays Nothing unless mainTableCheckBox is checked, and that Nothing is
            ' what SetItemTable receives on the non-API path.
            Dim ItemTable As String = Nothing  '将此数据保存到主数据表(自定义数据表)
            ' An API task with secondaryTableCheckBox must also use the main table.
            If GetTaskManageGroup().taobaoSiteRadioButton.Checked AndAlso GetTaskManageGroup().secondaryTableCheckBox.Checked Then
                If Not GetTaskManageGroup().mainTableCheckBox.Checked Then
                    MessageBox.Show(StringTable.GetString(305082876), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If

            If GetTaskManageGroup().mainTableCheckBox.Checked Then
                If GetTaskManageGroup().tableNameTextBox.Text.Trim.Length = 0 Then
                    MessageBox.Show(StringTable.GetString(305082785), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ItemTable = GetTaskManageGroup().tableNameTextBox.Text.Trim
                ' The first three characters are compared with the prefix string. A name of three
                ' characters or fewer is kept as typed. A longer name without the prefix gets it
                ' added, so "abcd" becomes the prefix followed by "abcd".
                If ItemTable.Length > 3 AndAlso ItemTable.Substring(0, 3) <> StringTable.GetString(305082758) Then
                    ItemTable = StringTable.GetString(305082758) & ItemTable
                End If
            End If

            ' The module-level key and secret are updated here, before the sort and category
            ' checks. A return after this line leaves them holding the form's values.
            _userAppKey = GetTaskManageGroup().AppKeyTextBox.Text.Trim
            _userAppSecret = GetTaskManageGroup().AppSecretTextBox.Text.Trim

            FormStep = 6

            ' The sort field starts at a fixed string from the string table. The rules step
            ' compares SortField with that same string to tell whether a primary sort column was
            ' chosen.
            Dim SortField As String = StringTable.GetString(305082780)  '排序字段
            Dim SortType As String = String.Empty  '排序顺序

            Dim SonSortField As String = StringTable.GetString(305082780) '副排序字段
            Dim SonSortType As String = String.Empty '副排序顺序

            ' A sort column is found by pairing each checked RadioButton with the ComboBox in the
            ' same container whose Tag equals the radio's Tag.
            If Not GetTaskManageGroup().enableAdvancedUploadCheckBox.Checked Then
                If GetTaskManageGroup().enableSpecialUploadCheckBox.Checked Then

                    ' If several combo boxes share the checked radio's Tag, the last one in the
                    ' Controls order sets the sort. An empty or unselected match stops the save.
                    ' With no radio checked, SortField keeps its starting string.
                    For Each radio As Control In GetTaskManageGroup().galleryColumnPanel.Controls
                        If TypeOf radio Is RadioButton AndAlso DirectCast(radio, RadioButton).Checked Then
                            For Each combo As Control In GetTaskManageGroup().galleryColumnPanel.Controls
                                If TypeOf combo Is ComboBox AndAlso combo.Tag = radio.Tag Then
                                    If DirectCast(combo, ComboBox).Items.Count > 0 Then
                                        If Not DirectCast(combo, ComboBox).SelectedItem Is Nothing Then
                                            ' The combo items must be DataRowView rows. One column
                                            ' gives the sort id and another gives the sort name.
                                            SortField = CStr(CType(DirectCast(combo, ComboBox).SelectedItem, DataRowView)(StringTable.GetString(305077394)))
                                            SortType = CStr(CType(DirectCast(combo, ComboBox).SelectedItem, DataRowView)(StringTable.GetString(305102130)))
                                        Else
                                            MessageBox.Show(StringTable.GetString(305082771), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            Exit Sub
                                        End If

                                    Else
                                        MessageBox.Show(StringTable.GetString(305082712), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        Exit Sub
                                    End If

                                End If
                            Next

                        End If
                    Next

                    ' The article column is read only when collection is not limited to guide
                    ' products. The result goes into the second sort pair, which the rules check
                    ' further down does not test.
                    If Not GetTaskManageGroup().onlyGuideProductsCheckBox.Checked Then
                        For Each radio As Control In GetTaskManageGroup().articleColumnPanel.Controls
                            If TypeOf radio Is RadioButton AndAlso DirectCast(radio, RadioButton).Checked Then
                                For Each combo As Control In GetTaskManageGroup().articleColumnPanel.Controls
                                    If TypeOf combo Is ComboBox AndAlso combo.Tag = radio.Tag Then
                                        If DirectCast(combo, ComboBox).Items.Count > 0 Then
                                            If Not DirectCast(combo, ComboBox).SelectedItem Is Nothing Then
                                                SonSortField = CStr(CType(DirectCast(combo, ComboBox).SelectedItem, DataRowView)(StringTable.GetString(305077394)))
                                                SonSortType = CStr(CType(DirectCast(combo, ComboBox).SelectedItem, DataRowView)(StringTable.GetString(305102130)))
                                            Else
                                                MessageBox.Show(StringTable.GetString(305082771), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                Exit Sub
                                            End If

                                        Else
                                            MessageBox.Show(StringTable.GetString(305082712), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            Exit Sub
                                        End If

                                    End If
                                Next

                            End If
                        Next
                    End If

                Else

                    ' Outside the special upload mode, only _uploadColumnGroupBox is searched, and
                    ' the second sort pair keeps its starting values.
                    For Each radio As Control In GetTaskManageGroup()._uploadColumnGroupBox.Controls
                        If TypeOf radio Is RadioButton AndAlso DirectCast(radio, RadioButton).Checked Then
                            For Each combo As Control In GetTaskManageGroup()._uploadColumnGroupBox.Controls
                                If TypeOf combo Is ComboBox AndAlso combo.Tag = radio.Tag Then
                                    If DirectCast(combo, ComboBox).Items.Count > 0 Then
                                        If Not DirectCast(combo, ComboBox).SelectedItem Is Nothing Then
                                            SortField = CStr(CType(DirectCast(combo, ComboBox).SelectedItem, DataRowView)(StringTable.GetString(305077394)))
                                            SortType = CStr(CType(DirectCast(combo, ComboBox).SelectedItem, DataRowView)(StringTable.GetString(305102130)))
                                        Else
                                            MessageBox.Show(StringTable.GetString(305082771), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            Exit Sub
                                        End If

                                    Else
                                        MessageBox.Show(StringTable.GetString(305082712), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        Exit Sub
                                    End If

                                End If
                            Next

                        End If
                    Next

                End If
            End If

            FormStep = 7
            ' The rules object is keyed by the display name of the selected database entry, not by
            ' its connection data.
            Dim ruleGroup As Runing.UpRules = New Runing.UpRules(CType(GetTaskManageGroup().DatabaseComboBox.SelectedItem, KeyValuePair(Of String, Runing.ApplicationData.DataBaseInfo)).Key)
            ' This reduces to: the target is secondary storage, or a primary sort field was
            ' chosen. Otherwise the task is rejected in the Else below.
            If GetTaskManageGroup().enableAdvancedUploadCheckBox.Checked OrElse (Not GetTaskManageGroup().enableAdvancedUploadCheckBox.Checked AndAlso SortField <> StringTable.GetString(305082780)) Then
                FormStep = 9
                With ruleGroup
                    ' This repeats the constructor's key. With secondary storage it is replaced by
                    ' the secondary database's key when the task is assembled.
                    .SetDatabase(CType(GetTaskManageGroup().DatabaseComboBox.SelectedItem, KeyValuePair(Of String, Runing.ApplicationData.DataBaseInfo)).Key)
                    ' IIf evaluates both arguments, so the casts in SetThumbnailPreset, SetWatermarkPreset
                    ' and SetSmallPicturePreset run even when their checkbox is unchecked. Only the result
                    ' for an unchecked box is discarded.
                    .SetThumbnailPreset(CStr(IIf(GetTaskManageGroup().ThumbnailCheckBox.Checked, CType(GetTaskManageGroup().ThumbnailComboBox.SelectedItem, KeyValuePair(Of String, Runing.ApplicationData.PictureSize)).Key, String.Empty)))
                    .SetWatermarkPreset(CStr(IIf(GetTaskManageGroup().ImageWatermarkCheckBox.Checked, CType(GetTaskManageGroup().ImageWatermarkComboBox.SelectedItem, KeyValuePair(Of String, Runing.ApplicationData.Watermark)).Key, String.Empty)))

                    FormStep = 10
                    ' The two checkbox states are copied as they are. No other control changes
                    ' them.
                    .SetRewriteTitle(GetTaskManageGroup().PseudoOriginalTitleCheckBox.Checked)
                    .SetRewriteContent(GetTaskManageGroup().PseudoOriginalBodyCheckBox.Checked)
                    If GetTaskManageGroup().AddInternalLinkCheckBox.Checked Then
                        ' The table name is the string form of the selected item, and an unchecked
                        ' box stores an empty string.
                        .SetKeyLinkTable(CStr(GetTaskManageGroup().AddInternalLinkComboBox.SelectedItem))
                    Else
                        .SetKeyLinkTable(String.Empty)
                    End If
                    If GetTaskManageGroup().AddTagCheckBox.Checked Then
                        .SetTagList(CStr(GetTaskManageGroup().AddTagComboBox.SelectedItem))
                    Else
                        .SetTagList(String.Empty)
                    End If
                    ' The template Key is taken without an earlier check that
                    ' ExistingTemplateComboBox has a selection.
                    .SetBodyTemplate(CType(GetTaskManageGroup().ExistingTemplateComboBox.SelectedItem, KeyValuePair(Of String, Runing.ApplicationData.ContentTemplate)).Key)
                    ' Two numeric values are joined by the separator string that the other value
                    ' pairs in this handler use too. Readers of this value split on that same string.
                    .SetClickCountRange(CStr(GetTaskManageGroup().ClickCountLowerNumericUpDown.Value) & StringTable.GetString(305089746) & CStr(GetTaskManageGroup().ClickCountUpperNumericUpDown.Value))
                    .SetSource(GetTaskManageGroup().ArticleSourceTextBox.Text)
                    ' The favorite range is stored as two numbers joined by the same separator
                    ' string as the click range, lower value first.
                    .SetFavoriteCountRange(CStr(GetTaskManageGroup().favoriteCountLowerNumericUpDown.Value) & StringTable.GetString(305089746) & CStr(GetTaskManageGroup().FavoriteCountUpperNumericUpDown.Value))

                    FormStep = 11
                    .SetSmallPicturePreset(CStr(IIf(GetTaskManageGroup().ResizeImageCheckBox.Checked, CType(GetTaskManageGroup().ResizeImageComboBox.SelectedItem, KeyValuePair(Of String, Runing.ApplicationData.PictureSize)).Key, String.Empty)))
                    ' The value stored is the negated selection index as text: index 0 gives "0",
                    ' index 2 gives "-2", and no selection (-1) gives "1".
                    .SetArcrank(CStr(-GetTaskManageGroup().ReviewStatusComboBox.SelectedIndex))
                    ' The pictures' and the FTP uploads' folder is named by the month: ConvertDateTokens keeps
                    ' y and M as they are (a "d" would become its "第N第" text).
                    .DateFolderFormat = "yyyyMM"
                    ' Id and name come from the DataRowView columns chosen above. When no radio
                    ' was checked, they hold the starting string and String.Empty.
                    .SetTypeId(SortField)
                    .SetTypeName(SortType)
                    .SetSecondTypeId(SonSortField)
                    .SetSecondTypeName(SonSortType)
                    ' With secondary data, the app key and secret go into the rules and the item
                    ' table is cleared. Otherwise the keys are blanked and ItemTable is used,
                    ' which is Nothing when mainTableCheckBox is unchecked. Only this second branch
                    ' sets the validity flag.
                    If GetTaskManageGroup().UploadApiConversionRadioButton.Checked Then
                        .SetAppKey(GetTaskManageGroup().AppKeyTextBox.Text.Trim)
                        .SetAppSecret(GetTaskManageGroup().AppSecretTextBox.Text.Trim)
                        .SetItemTable(Nothing)
                    Else
                        .SetAppKey(String.Empty)
                        .SetAppSecret(String.Empty)
                        .SetItemTable(ItemTable)
                        .SetIsValid(GetTaskManageGroup().taoDianJinUserPidCheckBox.Checked)
                    End If
                    ' The FTP flag is stored on every path, while the server details below are set
                    ' only when it is true.
                    .SetUploadToFtp(GetTaskManageGroup().EnableFtpUploadCheckBox.Checked)

                    If Not GetTaskManageGroup().enableAdvancedUploadCheckBox.Checked Then
                        If GetTaskManageGroup().enableSpecialUploadCheckBox.Checked Then
                            ' The NumericUpDown Decimal goes through CInt, which rounds halves to
                            ' even, so 2.5 gives 2.
                            .SetSpecialVersionNum(CInt(GetTaskManageGroup().galleryArticleCountNumericUpDown.Value))
                            ' galleryChannelModelComboBox must have a DataRowView selected. A
                            ' Nothing selection makes the column indexer throw, and the catch
                            ' reports FormStep 11.
                            .SetChannelTypeId(CStr(CType(GetTaskManageGroup().galleryChannelModelComboBox.SelectedItem, DataRowView)(StringTable.GetString(305077394))))
                            .SetAddonTable(CStr(CType(GetTaskManageGroup().galleryChannelModelComboBox.SelectedItem, DataRowView)(StringTable.GetString(305082625))))
                            If Not GetTaskManageGroup().onlyGuideProductsCheckBox.Checked Then
                                ' The article channel pair is set only when articles are collected
                                ' as well, mirroring the second sort pair above.
                                .SetSecondChannelTypeId(CStr(CType(GetTaskManageGroup().articleChannelModelComboBox.SelectedItem, DataRowView)(StringTable.GetString(305077394))))
                                .SetSecondAddonTable(CStr(CType(GetTaskManageGroup().articleChannelModelComboBox.SelectedItem, DataRowView)(StringTable.GetString(305082625))))
                            End If
                        Else
                            ' Outside the special mode, a single channel model supplies the type
                            ' id and the add-on table.
                            .SetChannelTypeId(CStr(CType(GetTaskManageGroup().channelModelComboBox.SelectedItem, DataRowView)(StringTable.GetString(305077394))))
                            .SetAddonTable(CStr(CType(GetTaskManageGroup().channelModelComboBox.SelectedItem, DataRowView)(StringTable.GetString(305082625))))
                        End If
                    End If

                    FormStep = 12
                    If GetTaskManageGroup().EnableFtpUploadCheckBox.Checked Then
                        ' The prefix string is prepended unless the host already starts with it.
                        .SetFtpServer(CStr(IIf(Not GetTaskManageGroup().FtpServerTextBox.Text.StartsWith(StringTable.GetString(305075334)), StringTable.GetString(305075334), String.Empty) & GetTaskManageGroup().FtpServerTextBox.Text))
                        ' User, password and port are stored as entered, with the port passed as
                        ' the decimal's string form.
                        .SetFtpUser(GetTaskManageGroup().FtpUsernameTextBox.Text)
                        .SetFtpPassword(GetTaskManageGroup().FtpPasswordTextBox.Text)
                        .SetFtpPort(CStr(GetTaskManageGroup().FtpPortNumericUpDown.Value))
                        .SetFtpDirectory(GetTaskManageGroup().ftpServerFolderTextBox.Text)
                        ' The folder is changed to begin with the separator string. The next step
                        ' removes one trailing copy of it when the last character equals it.
                        ' Writing that string as S, "img" becomes "Simg" and "imgS" also becomes
                        ' "Simg".
                        If Not .GetFtpDirectory().StartsWith(StringTable.GetString(305088049)) Then
                            .SetFtpDirectory(StringTable.GetString(305088049) & .GetFtpDirectory())
                        End If
                        If .GetFtpDirectory().Substring(.GetFtpDirectory().Length - 1, 1) = StringTable.GetString(305088049) Then
                            .SetFtpDirectory(.GetFtpDirectory().Substring(0, .GetFtpDirectory().Length - 1))
                        End If
                    End If
                End With

                FormStep = 13
                If Not GetTaskManageGroup().enableAdvancedUploadCheckBox.Checked Then
                    ' The site's configuration rows are read with the same prefix pattern, so that
                    ' two of them can supply the media folder and the caption.
                    StrSql = StringTable.GetString(305082642) & oldDateInfo.TablePrefix & StringTable.GetString(305083121)
                    DataTab = AppUtilities.QueryTable(oldDateInfo.ConnStr, StrSql, ErrStr)
                    ' On success both values are read from DataTab before it is disposed. On
                    ' failure the task is not saved.
                    If ErrStr.Length = 0 Then
                        With ruleGroup
                            ' Each DataTab.Select filter must match at least one row; otherwise
                            ' indexing (0) throws and the catch reports FormStep 13. A fixed suffix
                            ' is appended to the site root.
                            .SetMediasDir(CStr(DataTab.Select(StringTable.GetString(305083010))(0)(StringTable.GetString(305083910)) & StringTable.GetString(305082979)))
                            .SetCaption(CStr(DataTab.Select(StringTable.GetString(305082997))(0)(StringTable.GetString(305083910))))
                        End With
                        DataTab.Dispose()
                    Else
                        MessageBox.Show(StringTable.GetString(305082962), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                Else
                    ' Secondary storage needs no site media folder, and its caption is a fixed
                    ' string from the string table.
                    ruleGroup.SetMediasDir(String.Empty)
                    ruleGroup.SetCaption(StringTable.GetString(305082889))
                End If
            Else
                ' Reached when the upload goes to the site database but no primary sort column was
                ' chosen.
                MessageBox.Show(StringTable.GetString(305082911), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            FormStep = 14
            '将进入数组
            If (Tasks Is Nothing) Then
                Tasks = New Dictionary(Of String, AcquisitionTask)
            End If
            Dim classTask As AcquisitionTask = New AcquisitionTask
            With (classTask)
                FormStep = 15
                .SetCaption(GetTaskManageGroup()._taskNameTextBox.Text.Trim)
                If (GetTaskManageGroup().taobaoSiteRadioButton.Checked) Then
                    ' The API-site and shop paths set a fixed website string. The off-site path
                    ' sets the name of the selected site instead.
                    .SetWebsite(StringTable.GetString(305102705))

                    ' The API path fills ApiAcquisition and the PID path fills PidAcquisition. The
                    ' grids later test whether ApiAcquisition is Nothing to choose how the page is
                    ' displayed.
                    If (GetTaskManageGroup().TaobaoSiteApiCollectionRadioButton.Checked) Then
                        ' ------Api采集参数
                        .ApiAcquisition = New Dictionary(Of String, String)
                        '追加参数第一个参数是价格前缀
                        If GetTaskManageGroup().creditRangeCheckBox.Checked Then
                            ' CreditLevels is indexed by the integer in each select control's Tag.
                            ' That Tag must hold a number that CInt can convert.
                            .ApiAcquisition.Add(StringTable.GetString(305095173), GetTaskManageGroup().CreditLevels(CInt(GetTaskManageGroup().taobaoSiteCreditLowerPictureBox.Tag)))
                            ' The upper credit level is looked up the same way as the lower one,
                            ' through its own select control's Tag.
                            .ApiAcquisition.Add(StringTable.GetString(305095186), GetTaskManageGroup().CreditLevels(CInt(GetTaskManageGroup().taobaoSiteCreditUpperPictureBox.Tag)))
                        End If

                        ' The page Point depends on the mode. A UserName of 0 gives (1,1). A
                        ' checked page count N gives (N,1). Otherwise a fixed value is sent and
                        ' the Point is (10,10), which the grid shows as fixed text because Y
                        ' equals 10.
                        If CInt(AppUtilities.UserName) = 0 Then
                            .ApiAcquisition.Add(StringTable.GetString(305097916), CStr(1)) '第二个参数是第几页开始,第一页
                            .SetPage(New Point(1, 1))
                        Else
                            If GetTaskManageGroup().collectPageCountCheckBox.Checked Then
                                .ApiAcquisition.Add(StringTable.GetString(305097916), GetTaskManageGroup().taobaoSitePageCountNumericUpDown.Value.ToString)
                                .SetPage(New Point(CInt(GetTaskManageGroup().taobaoSitePageCountNumericUpDown.Value), 1))
                            Else
                                .ApiAcquisition.Add(StringTable.GetString(305097916), StringTable.GetString(305083368))
                                .SetPage(New Point(10, 10))
                            End If

                        End If

                        If GetTaskManageGroup().commissionRateCheckBox.Checked Then
                            ' Prices are sent as whole hundredths. For example, 12.34 becomes
                            ' 1234. CInt rounds halves to even, so 12.345 becomes 1234. A product
                            ' above Int32.MaxValue throws OverflowException and ends in the catch
                            ' with FormStep 15.
                            .ApiAcquisition.Add(StringTable.GetString(305095622), CStr(CInt(GetTaskManageGroup().taobaoSiteCommissionLowerNumericUpDown.Value * 100D)))
                            ' The upper commission limit is scaled to hundredths like the lower
                            ' one, so 5.5 is sent as "550".
                            .ApiAcquisition.Add(StringTable.GetString(305095595), CStr(CInt(GetTaskManageGroup().taobaoSiteCommissionUpperNumericUpDown.Value * 100D)))
                        End If

                        If GetTaskManageGroup().thirtyDayPromotionCheckBox.Checked Then
                            ' Unlike the price interval, these values are sent unscaled, as Decimal.ToString
                            ' text. That text uses the current culture's decimal separator.
                            .ApiAcquisition.Add(StringTable.GetString(305095602), GetTaskManageGroup().taobaoSitePromotionLowerNumericUpDown.Value.ToString)
                            ' The upper promotion limit is also sent unscaled, as Decimal.ToString
                            ' text in the current culture.
                            .ApiAcquisition.Add(StringTable.GetString(305095576), GetTaskManageGroup().taobaoSitePromotionUpperNumericUpDown.Value.ToString)
                        End If

                        If GetTaskManageGroup().taobaoSitePriceRangeCheckBox.Checked Then
                            ' The limits are sent as Decimal text, and SetPriceRange keeps them as
                            ' Single values. A range of 0 to 0 equals PointF.Empty, so the grid
                            ' shows it the same way as no range.
                            .ApiAcquisition.Add(StringTable.GetString(305095234), GetTaskManageGroup().taobaoSitePriceLowerNumericUpDown.Value.ToString)
                            .ApiAcquisition.Add(StringTable.GetString(305095248), GetTaskManageGroup().taobaoSitePriceUpperNumericUpDown.Value.ToString)
                            .SetPriceRange(New System.Drawing.PointF(CSng(GetTaskManageGroup().taobaoSitePriceLowerNumericUpDown.Value), CSng(GetTaskManageGroup().taobaoSitePriceUpperNumericUpDown.Value)))
                        Else
                            .SetPriceRange(PointF.Empty)
                        End If

                        If GetTaskManageGroup().totalDealCheckBox.Checked Then
                            ' The deal count limits are sent as Decimal text, with no scaling or
                            ' rounding.
                            .ApiAcquisition.Add(StringTable.GetString(305095520), GetTaskManageGroup().taobaoSiteDealLowerNumericUpDown.Value.ToString)
                            .ApiAcquisition.Add(StringTable.GetString(305095499), GetTaskManageGroup().taobaoSiteDealUpperNumericUpDown.Value.ToString)
                        End If

                        If GetTaskManageGroup().autoShipCheckBox.Checked Then
                            ' Every seller or product flag below adds its own key with the same
                            ' value string. An unchecked box adds nothing.
                            .ApiAcquisition.Add(StringTable.GetString(305095200), StringTable.GetString(305088186))
                        End If
                        If GetTaskManageGroup().consumerProtectionSellerCheckBox.Checked Then
                            .ApiAcquisition.Add(StringTable.GetString(305095670), StringTable.GetString(305088186))
                        End If
                        If GetTaskManageGroup().advancePaymentCheckBox.Checked Then
                            .ApiAcquisition.Add(StringTable.GetString(305097964), StringTable.GetString(305088186))
                        End If
                        If GetTaskManageGroup().cashOnDeliveryCheckBox.Checked Then
                            .ApiAcquisition.Add(StringTable.GetString(305097900), StringTable.GetString(305088186))
                        End If
                        If GetTaskManageGroup().thirtyDayRepairCheckBox.Checked Then
                            .ApiAcquisition.Add(StringTable.GetString(305097976), StringTable.GetString(305088186))
                        End If
                        If GetTaskManageGroup().overseasProductCheckBox.Checked Then
                            .ApiAcquisition.Add(StringTable.GetString(305095479), StringTable.GetString(305088186))
                        End If
                        If GetTaskManageGroup().tmallProductCheckBox.Checked Then
                            .ApiAcquisition.Add(StringTable.GetString(305097922), StringTable.GetString(305088186))
                        End If
                        If GetTaskManageGroup().sevenDayReturnCheckBox.Checked Then
                            .ApiAcquisition.Add(StringTable.GetString(305095427), StringTable.GetString(305088186))
                        End If
                        If GetTaskManageGroup().vipCardCheckBox.Checked Then
                            .ApiAcquisition.Add(StringTable.GetString(305095462), StringTable.GetString(305088186))
                        End If
                        If GetTaskManageGroup().couponCheckBox.Checked Then
                            .ApiAcquisition.Add(StringTable.GetString(305095512), StringTable.GetString(305088186))
                        End If
                        ' SelectedIndex 0 means no sort. Choose is 1-based, so index 3 sends the
                        ' third string. An index above the eleven choices makes Choose return
                        ' Nothing, which CStr turns into an empty string.
                        If GetTaskManageGroup().taobaoSiteSortComboBox.SelectedIndex > 0 Then
                            .ApiAcquisition.Add(StringTable.GetString(305095649), CStr(Choose(GetTaskManageGroup().taobaoSiteSortComboBox.SelectedIndex, StringTable.GetString(305077048), StringTable.GetString(305076999), StringTable.GetString(305077015), StringTable.GetString(305071333), StringTable.GetString(305071307), StringTable.GetString(305071314), StringTable.GetString(305071289), StringTable.GetString(305071233), StringTable.GetString(305071205), StringTable.GetString(305071178), StringTable.GetString(305071188))))
                        End If

                        If GetTaskManageGroup().taobaoSiteKeywordTextBox.Text.Trim.Length > 0 Then
                            ' The keyword is stored twice, once as a request parameter and once on
                            ' the task for display in the grid.
                            .ApiAcquisition.Add(StringTable.GetString(305095280), GetTaskManageGroup().taobaoSiteKeywordTextBox.Text.Trim)
                            .SetKeyword(GetTaskManageGroup().taobaoSiteKeywordTextBox.Text.Trim)
                        End If

                        ' Stores whether whole shops are collected, taken from the onSiteCollectShopCheckBox
                        ' box.
                        .SetAcqShop(GetTaskManageGroup().onSiteCollectShopCheckBox.Checked)

                        '一级分类配置
                        Dim selectCat As String = String.Empty
                        ' CollectCheckedNames returns the checked category ids, and selectCat is
                        ' read afterwards as the matching names.
                        Dim selectCid As String = GetTaskManageGroup().CollectCheckedNames(GetTaskManageGroup().taobaoSiteCategoryTreeView.Nodes, selectCat)
                        ' With no category selected, a UserName of 0 stops here. Other users may
                        ' confirm and continue; the API then supplies all top-level categories
                        ' below.
                        If selectCid Is Nothing OrElse selectCid.Length = 0 Then
                            If CInt(AppUtilities.UserName) = 0 Then
                                MessageBox.Show(StringTable.GetString(305083391), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Exit Sub
                            End If
                            If MessageBox.Show(StringTable.GetString(305083344), StringTable.GetString(305074141), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
                                Exit Sub
                            End If
                        End If
                        ' A fixed string from the string table counts as no selection here, so
                        ' categories are then fetched from the API. When UserName is 0, only the
                        ' first comma-separated id and name are used, so "12,34" sends "12".
                        If selectCid IsNot Nothing AndAlso selectCid.Length > 0 AndAlso selectCid <> StringTable.GetString(305102144) Then
                            If CInt(AppUtilities.UserName) = 0 Then
                                .ApiAcquisition.Add(StringTable.GetString(305095297), selectCid.Split(","c)(0))
                                .SetCaseName(selectCat.Split(","c)(0))
                            Else
                                .ApiAcquisition.Add(StringTable.GetString(305095297), selectCid)
                                .SetCaseName(selectCat)
                            End If
                        Else
                            '获取后台类目
                            Dim categoriesResponse As Top.Api.Response.ItemcatsGetResponse
                            Try
                                ' The parent id 0L asks for top-level categories. The key and
                                ' secret come straight from the text boxes, and any exception
                                ' during the call or the check stops the save.
                                categoriesResponse = GetItemCategories(GetTaskManageGroup().AppKeyTextBox.Text.Trim, GetTaskManageGroup().AppSecretTextBox.Text.Trim, 0L)

                                If categoriesResponse.IsError Then
                                    MessageBox.Show(StringTable.GetString(305083287), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            Catch ex As Exception
                                MessageBox.Show(StringTable.GetString(305083180), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End Try
                            Dim CatList As List(Of String) = New List(Of String)
                            ' When UserName is 0, the first returned category alone is used. An
                            ' empty ItemCats list makes the index throw, and the catch reports
                            ' FormStep 15.
                            If CInt(AppUtilities.UserName) = 0 Then
                                .ApiAcquisition.Add(StringTable.GetString(305095297), CStr(categoriesResponse.ItemCats(0).Cid))
                                .SetCaseName(categoriesResponse.ItemCats(0).Name)
                            Else
                                ' All returned ids are joined with a separator different from the
                                ' one used for value pairs, so ids 1, 2 and 3 give 1, then
                                ' separator, then 2, then separator, then 3.
                                For cv As Integer = 0 To categoriesResponse.ItemCats.Count - 1
                                    CatList.Add(CStr(categoriesResponse.ItemCats(cv).Cid))
                                Next
                                .ApiAcquisition.Add(StringTable.GetString(305095297), Join(CatList.ToArray, StringTable.GetString(305089496)))
                                .SetCaseName(StringTable.GetString(305102159))
                            End If
                        End If

                        ' The node looked up by the key string acts as an all-regions switch. When
                        ' it is missing or checked, no region parameter is added. When it is
                        ' unchecked and nothing else is checked, Yes continues without a region
                        ' and No stops the save.
                        If GetTaskManageGroup().taobaoSiteRegionTreeView.Nodes(StringTable.GetString(305094166)) IsNot Nothing AndAlso Not GetTaskManageGroup().taobaoSiteRegionTreeView.Nodes(StringTable.GetString(305094166)).Checked Then
                            Dim regionIds As String = GetTaskManageGroup().GetCheckedNodeValues(GetTaskManageGroup().taobaoSiteRegionTreeView.Nodes, False)
                            If regionIds IsNot Nothing AndAlso regionIds.Length > 0 Then

                                .ApiAcquisition.Add(StringTable.GetString(305095216), regionIds)

                            Else
                                If MessageBox.Show(StringTable.GetString(305083167), StringTable.GetString(305074141), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                                    Exit Sub
                                End If

                            End If
                        End If
                    Else
                        ' -----PID采集参数

                        If GetTaskManageGroup().TaobaoSitePidKeywordTextBox.Text.Trim.Length = 0 Then
                            ' The PID keyword is required and also becomes the task's case name.
                            MessageBox.Show(StringTable.GetString(305085662), StringTable.GetString(305088641), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        End If
                        .SetCaseName(GetTaskManageGroup().TaobaoSitePidKeywordTextBox.Text.Trim)
                        .PidAcquisition = New Dictionary(Of String, String)
                        .PidAcquisition.Add(StringTable.GetString(305097785), GetTaskManageGroup().TaobaoSitePidKeywordTextBox.Text.Trim)
                        ' The PID page Point is (1, N), with the count in Y, which is the reverse
                        ' of the API path. Because ApiAcquisition is Nothing here, the grid shows
                        ' "1", the separator, then N.
                        If CInt(AppUtilities.UserName) = 0 Then
                            .SetPage(New Point(1, 1))
                            .PidAcquisition.Add(StringTable.GetString(305097761), CStr(1)) '第二个参数是第几页开始,第一页
                        Else
                            .PidAcquisition.Add(StringTable.GetString(305097761), CStr(GetTaskManageGroup().TaobaoSitePidPageNumericUpDown.Value))
                            .SetPage(New Point(1, CInt(GetTaskManageGroup().TaobaoSitePidPageNumericUpDown.Value)))
                        End If

                        If GetTaskManageGroup().TaobaoSitePidPriceRangeCheckBox.Checked Then
                            ' The price is sent as one value, lower and upper joined by the pair
                            ' separator, while SetPriceRange keeps them as two Single values.
                            .PidAcquisition.Add(StringTable.GetString(305097735), CStr(GetTaskManageGroup().TaobaoSitePidPriceLowerNumericUpDown.Value) & StringTable.GetString(305089746) & CStr(GetTaskManageGroup().TaobaoSitePidPriceUpperNumericUpDown.Value))
                            .SetPriceRange(New System.Drawing.PointF(CSng(GetTaskManageGroup().TaobaoSitePidPriceLowerNumericUpDown.Value), CSng(GetTaskManageGroup().TaobaoSitePidPriceUpperNumericUpDown.Value)))
                        Else
                            .SetPriceRange(PointF.Empty)
                        End If
                        ' Here SelectedIndex + 1 is used, so index 0 sends the first string and
                        ' only index -1 skips the sort. The API path instead treats index 0 as no
                        ' sort.
                        If GetTaskManageGroup().TaobaoSitePidSortComboBox.SelectedIndex >= 0 Then
                            .PidAcquisition.Add(StringTable.GetString(305095649), CStr(Choose(GetTaskManageGroup().TaobaoSitePidSortComboBox.SelectedIndex + 1, StringTable.GetString(305071167), StringTable.GetString(305071153), StringTable.GetString(305071104), StringTable.GetString(305071120), StringTable.GetString(305071614), StringTable.GetString(305071565), StringTable.GetString(305071580))))
                        End If

                        ' The Tag must hold a List(Of String) parallel to the list items. Each
                        ' checked item adds a key made of a prefix and its position, with the
                        ' value at the item's own index. Checked indices 2 and 5 give prefix0 with
                        ' brandValues(2) and prefix1 with brandValues(5).
                        If GetTaskManageGroup().TaobaoSitePidOtherConditionsCheckedListBox.CheckedItems.Count > 0 Then
                            Dim brandValues As List(Of String)
                            If Not GetTaskManageGroup().TaobaoSitePidOtherConditionsCheckedListBox.Tag Is Nothing Then
                                brandValues = CType(GetTaskManageGroup().TaobaoSitePidOtherConditionsCheckedListBox.Tag, List(Of String))
                                For checkedIndex As Integer = 0 To GetTaskManageGroup().TaobaoSitePidOtherConditionsCheckedListBox.CheckedItems.Count - 1
                                    .PidAcquisition.Add(StringTable.GetString(305085625) & checkedIndex, brandValues(GetTaskManageGroup().TaobaoSitePidOtherConditionsCheckedListBox.CheckedIndices(checkedIndex)))
                                Next
                            End If
                        End If

                        Dim catName As String = String.Empty
                        ' Ids and names are sent together as one value, joined by the pair
                        ' separator.
                        Dim categoryIds As String = GetTaskManageGroup().CollectCheckedNames(GetTaskManageGroup().taobaoSiteCategoryTreeView.Nodes, catName)
                        If categoryIds IsNot Nothing AndAlso categoryIds.Length > 0 Then
                            .PidAcquisition.Add(StringTable.GetString(305098200), categoryIds & StringTable.GetString(305089746) & catName)
                        End If

                        ' Unlike the API path, the PID path has no check of the all-regions node
                        ' and adds whatever values are checked.
                        Dim regionIds As String = GetTaskManageGroup().GetCheckedNodeValues(GetTaskManageGroup().taobaoSiteRegionTreeView.Nodes, False)
                        If regionIds IsNot Nothing AndAlso regionIds.Length > 0 Then
                            .PidAcquisition.Add(StringTable.GetString(305098146), regionIds)
                        End If
                    End If
                Else
                    ' Shop collection is a separate mode with its own dictionary and website
                    ' marker.
                    If (GetTaskManageGroup().taobaoShopRadioButton.Checked) Then

                        '商品组采集
                        .SetWebsite(StringTable.GetString(305102658)) '标记为商品组采集
                        .ApiShopAcquisition = New Dictionary(Of String, String)

                        ' The same tree is read twice. The True result is the parameter value, and
                        ' the False result below is the case name.
                        Dim shopCategoryIds As String = GetTaskManageGroup().GetCheckedNodeValues(GetTaskManageGroup().shopCategoryTreeView.Nodes, True)

                        ' At least one shop category must be checked, and the False-mode read of
                        ' the same tree becomes the case name.
                        If shopCategoryIds IsNot Nothing AndAlso shopCategoryIds.Length > 0 Then
                            .ApiShopAcquisition.Add(StringTable.GetString(305095297), shopCategoryIds)
                            .SetCaseName(GetTaskManageGroup().GetCheckedNodeValues(GetTaskManageGroup().shopCategoryTreeView.Nodes, False))
                        Else
                            MessageBox.Show(StringTable.GetString(305085578), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub

                        End If
                        '追加参数第一个参数是价格前缀
                        If GetTaskManageGroup().shopCreditRangeCheckBox.Checked Then
                            ' Shop credit limits use the same CreditLevels lookup through each
                            ' control's integer Tag as the API path.
                            .ApiShopAcquisition.Add(StringTable.GetString(305095173), GetTaskManageGroup().CreditLevels(CInt(GetTaskManageGroup().taobaoShopCreditLowerPictureBox.Tag)))
                            .ApiShopAcquisition.Add(StringTable.GetString(305095186), GetTaskManageGroup().CreditLevels(CInt(GetTaskManageGroup().taobaoShopCreditUpperPictureBox.Tag)))
                        End If

                        ' The shop path mirrors the API page rules, but without a page count it
                        ' uses (99,99). Since ApiAcquisition is Nothing, the grid shows "99", the
                        ' separator, then "99".
                        If CInt(AppUtilities.UserName) = 0 Then
                            .ApiShopAcquisition.Add(StringTable.GetString(305097916), CStr(1)) '第二个参数是第几页开始,第一页
                            .SetPage(New Point(1, 1))
                        Else
                            If GetTaskManageGroup().shopPageCountCheckBox.Checked Then
                                .ApiShopAcquisition.Add(StringTable.GetString(305097916), GetTaskManageGroup().shopPageCountNumericUpDown.Value.ToString)
                                .SetPage(New Point(CInt(GetTaskManageGroup().shopPageCountNumericUpDown.Value), 1))
                            Else
                                .ApiShopAcquisition.Add(StringTable.GetString(305097916), StringTable.GetString(305085563))
                                .SetPage(New Point(99, 99))
                            End If
                        End If

                        If GetTaskManageGroup().shopCommissionRateCheckBox.Checked Then
                            ' Commission limits are scaled to hundredths, as the API price interval is.
                            .ApiShopAcquisition.Add(StringTable.GetString(305071426), CStr(CInt(GetTaskManageGroup().shopCommissionLowerNumericUpDown.Value * 100D)))
                            .ApiShopAcquisition.Add(StringTable.GetString(305071399), CStr(CInt(GetTaskManageGroup().shopCommissionUpperNumericUpDown.Value * 100D)))
                        End If
                        If GetTaskManageGroup().shopProductCountCheckBox.Checked Then
                            ' Counts go through CInt, so fractional values round halves to even
                            ' before they are sent.
                            .ApiShopAcquisition.Add(StringTable.GetString(305096906), CStr(CInt(GetTaskManageGroup().shopProductCountLowerNumericUpDown.Value)))
                            .ApiShopAcquisition.Add(StringTable.GetString(305096913), CStr(CInt(GetTaskManageGroup().shopProductCountUpperNumericUpDown.Value)))
                        End If

                        If GetTaskManageGroup().shopCumulativePromotionCheckBox.Checked Then
                            ' Cumulative promotion limits are sent as whole numbers in the same
                            ' way as the product counts.
                            .ApiShopAcquisition.Add(StringTable.GetString(305096890), CStr(CInt(GetTaskManageGroup().shopCumulativePromotionLowerNumericUpDown.Value)))
                            .ApiShopAcquisition.Add(StringTable.GetString(305096834), CStr(CInt(GetTaskManageGroup().shopCumulativePromotionUpperNumericUpDown.Value)))
                        End If

                        If GetTaskManageGroup().shopCollectionKeywordTextBox.Text.Trim.Length > 0 Then
                            .ApiShopAcquisition.Add(StringTable.GetString(305095280), GetTaskManageGroup().shopCollectionKeywordTextBox.Text.Trim)
                            .SetKeyword(GetTaskManageGroup().shopCollectionKeywordTextBox.Text.Trim)
                        End If

                        '排序
                        If GetTaskManageGroup().shopCollectionSortComboBox.SelectedIndex > 0 Then
                            .ApiShopAcquisition.Add(StringTable.GetString(305071532), CStr(Choose(GetTaskManageGroup().shopCollectionSortComboBox.SelectedIndex, StringTable.GetString(305071547), StringTable.GetString(305071493), StringTable.GetString(305071505))))
                            .ApiShopAcquisition.Add(StringTable.GetString(305071485), CStr(IIf(GetTaskManageGroup().shopSortDescendingRadioButton.Checked, StringTable.GetString(305071437), StringTable.GetString(305085554))))
                        End If

                        ' The tmall shop flag uses the same shared value string as the other
                        ' flags.
                        If GetTaskManageGroup().tmallShopCheckBox.Checked Then
                            .ApiShopAcquisition.Add(StringTable.GetString(305096812), StringTable.GetString(305088186))
                        End If

                    Else
                        If GetTaskManageGroup().taobaoOffSiteRadioButton.Checked Then
                            FormStep = 16
                            '淘宝一级类目
                            Select Case GetTaskManageGroup().CollectionSiteComboBox.SelectedItem
                                Case Is = StringTable.GetString(305102183)
                                    ' All four shop combo boxes need a selection. An empty one
                                    ' throws in ToString and ends in the catch with FormStep 16.
                                    .SetCaseName(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString & StringTable.GetString(305089746) & GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString & StringTable.GetString(305089746) & GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString & StringTable.GetString(305089746) & GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedItem.ToString)

                                Case Is = StringTable.GetString(305102204)
                                    .SetCaseName(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString & StringTable.GetString(305089746) & GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString & StringTable.GetString(305089746) & GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString & StringTable.GetString(305089746) & GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedItem.ToString)

                                Case Is = StringTable.GetString(305102718)
                                    .SetCaseName(GetTaskManageGroup().collectionLevel1CategoryListBox.SelectedItem.ToString & StringTable.GetString(305089746) & GetTaskManageGroup().collectionLevel2CategoryListBox.SelectedItem.ToString & StringTable.GetString(305089746) & GetTaskManageGroup().collectionLevel3CategoryListBox.SelectedItem.ToString & StringTable.GetString(305089746) & GetTaskManageGroup().collectionLevel4CategoryListBox.SelectedItem.ToString)

                            End Select
                            ' The URL is stored untrimmed, exactly as it was parsed in the host
                            ' check.
                            .SetUrl(GetTaskManageGroup().collectionLinkTextBox.Text)
                            ' The keyword is stored only when keywordCheckBox is checked, and an
                            ' empty string otherwise.
                            .SetKeyword(CStr(IIf(GetTaskManageGroup().keywordCheckBox.Checked, GetTaskManageGroup().keywordTextBox.Text, String.Empty)))
                            .SetOnlyShopping(GetTaskManageGroup().onlyGuideProductsCheckBox.Checked)
                            .SetOnlyInformation(GetTaskManageGroup().articlesOnlyCheckBox.Checked)
                            If CInt(AppUtilities.UserName) = 0 Then
                                .SetPage(New Point(1, 1))
                            Else
                                ' With a page range, the Point holds start and end. Otherwise it
                                ' holds Point.Empty, which the grids show as fixed text, as they
                                ' also do for a range of 0 to 0.
                                .SetPage(CType(IIf(GetTaskManageGroup().pageRangeRadioButton.Checked, New Point(CInt(GetTaskManageGroup().startPageNumericUpDown.Value), CInt(GetTaskManageGroup().endPageNumericUpDown.Value)), Point.Empty), Point))
                            End If

                            ' An unchecked price range stores PointF.Empty, and the grid columns
                            ' display that as fixed text.
                            .SetPriceRange(CType(IIf(GetTaskManageGroup().priceRangeCheckBox.Checked, New PointF(CSng(GetTaskManageGroup().priceLowerLimitNumericUpDown.Value), CSng(GetTaskManageGroup().PriceUpperLimitNumericUpDown.Value)), PointF.Empty), PointF))
                            ' The website becomes the selected site's text, the same item the
                            ' link's host was checked against.
                            .SetWebsite(CStr(GetTaskManageGroup().CollectionSiteComboBox.SelectedItem))
                            .SetAcqShop(GetTaskManageGroup().offSiteCollectShopCheckBox.Checked)

                        End If
                    End If
                End If
                FormStep = 17

                If GetTaskManageGroup().reviewCollectionCheckBox.Checked Then
                    ' 999 replaces the numeric value when reviewCollectionAllPagesRadioButton is checked. IIf returns
                    ' Object, so CInt converts either result.
                    .SetRatePage(CInt(IIf(GetTaskManageGroup().reviewCollectionAllPagesRadioButton.Checked, 999, GetTaskManageGroup().reviewCollectionPageCountNumericUpDown.Value)))
                    ' The shuffle flag is stored only together with a review page count, inside
                    ' the same check.
                    .SetRateRandom(GetTaskManageGroup().deduplicateShuffleCheckBox.Checked)
                End If

                ' Secondary storage must pass the same allow-list check as the main database
                ' above.
                If GetTaskManageGroup().enableAdvancedUploadCheckBox.Checked Then
                    If GetTaskManageGroup().advancedUploadMyDatabaseComboBox.SelectedItem Is Nothing Then
                        MessageBox.Show(StringTable.GetString(305072559), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    ' If the selected pair's Value is Nothing, reading Address throws, and the
                    ' catch reports FormStep 17.
                    Dim dbi As KeyValuePair(Of String, Runing.ApplicationData.DataBaseInfo) = CType(GetTaskManageGroup().advancedUploadMyDatabaseComboBox.SelectedItem, KeyValuePair(Of String, Runing.ApplicationData.DataBaseInfo))

                    Dim DbFolder2 As New List(Of String)
                    DbFolder2.AddRange(AppUtilities.ApplicationTitle.Split(","c))
                    Dim CurrentDb2 As String = dbi.Value.Address & StringTable.GetString(305088618) & dbi.Value.DataBase
                    If Not DbFolder2.Contains(CurrentDb2) Then
                        MessageBox.Show(StringTable.GetString(305072483), StringTable.GetString(305074141), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    ' This replaces the key set when ruleGroup was made, so the rules point at the
                    ' secondary database.
                    ruleGroup.SetDatabase(dbi.Key)
                    ' pendingImportDataTreeView.Tag must hold a SourceCatalog. Any other type makes the cast
                    ' throw.
                    Dim project As Runing.SourceCatalog = CType(GetTaskManageGroup().pendingImportDataTreeView.Tag, Runing.SourceCatalog)
                    ' A Nothing Tag casts to Nothing, and reading TemplateName then throws with
                    ' FormStep 17.
                    .SetCatalogName(project.TemplateName)
                End If

                ' The picture location is set only when downloadImagesCheckBox is checked, and is an empty string
                ' otherwise.
                .SetDataLocation(GetTaskManageGroup().dataSaveTextBox.Text)
                ' A saved task, new or edited, is always marked to run, and the first grid shows
                ' this flag in its first column.
                .SetExecute(True)
                ' Daily repetition is copied straight from DailyRepeatCheckBox.
                .SetEveryDay(GetTaskManageGroup().DailyRepeatCheckBox.Checked)
                .SetPicLocation(CStr(IIf(GetTaskManageGroup().downloadImagesCheckBox.Checked, GetTaskManageGroup().imageSaveTextBox.Text, String.Empty)))
                ' The rules are attached last, after any switch to the secondary database, so the
                ' task carries the final database key.
                .SetUploadRules(ruleGroup)
            End With
            FormStep = 18
            ' Each time entry is added to the list returned by GetAcqTimes, in list order.
            If GetTaskManageGroup().scheduledCollectionCheckBox.Checked Then
                For idx As Integer = 0 To GetTaskManageGroup().specifiedTimesListBox.Items.Count - 1
                    ' Each list entry must parse as a date in the current culture. A
                    ' FormatException ends in the catch with FormStep 18.
                    classTask.GetAcqTimes().Add(DateTime.Parse(GetTaskManageGroup().specifiedTimesListBox.Items.Item(idx).ToString()))
                Next
            End If
            FormStep = 19
            ' The key is the trimmed caption, so a name differing only in surrounding spaces edits
            ' the same task.
            If (Tasks.ContainsKey(classTask.GetCaption())) Then
                '编辑旧任务
                classTask.SetCompleteResultIds(Tasks.Item(classTask.GetCaption()).GetCompleteResultIds())
                Tasks(classTask.GetCaption()) = classTask
                ' Existing rows are not edited in place. RebuildTaskGrids redraws the grids from
                ' the updated Tasks dictionary.
                RebuildTaskGrids()
                ' The argument is True only when Ctrl is held while this line runs and a file
                ' exists at the path given by the string table.
                classTask.SaveTaskConfig(My.Computer.Keyboard.CtrlKeyDown AndAlso File.Exists(StringTable.GetString(305085512)))
                MessageBox.Show(StringTable.GetString(305085529))
            Else
                FormStep = 20
                ' A new task is added to Tasks and then gets a row in each of the two grids, and
                ' each row's Tag holds the task object.
                Tasks.Add(classTask.GetCaption(), classTask)
                ' Rows.Add returns the new row's index, which is kept as text and turned back into
                ' an integer with CInt.
                Dim rowIndex As String = CStr(GetTaskListGrid().Rows.Add())
                With GetTaskListGrid().Rows.Item(CInt(rowIndex))
                    .Cells.Item(StringTable.GetString(305102063)).Value = classTask.GetExecute()
                    .Cells.Item(StringTable.GetString(305102052)).Value = classTask.GetCaption()
                    .Cells.Item(StringTable.GetString(305102069)).Value = classTask.GetWebsite()
                    .Cells.Item(StringTable.GetString(305102022)).Value = classTask.GetCaseName()
                    .Cells.Item(StringTable.GetString(305102039)).Value = classTask.GetUploadRules().GetDatabase()
                    .Cells.Item(StringTable.GetString(305101996)).Value = classTask.GetUploadRules().GetTypeName()
                    .Cells.Item(StringTable.GetString(305102013)).Value = classTask.GetKeyword()
                    ' The cell shows fixed text for PointF.Empty, and otherwise lower, separator,
                    ' upper, for example "10", the separator, then "50".
                    .Cells.Item(StringTable.GetString(305102000)).Value = IIf(classTask.GetPriceRange() = PointF.Empty, StringTable.GetString(305102583), classTask.GetPriceRange().X & StringTable.GetString(305102536) & classTask.GetPriceRange().Y)
                    ' API tasks show fixed text when Page.Y is 10 and otherwise X alone, so (3,1)
                    ' shows "3". Other tasks show fixed text for Point.Empty and otherwise X,
                    ' separator, Y.
                    .Cells.Item(StringTable.GetString(305101953)).Value = IIf(classTask.ApiAcquisition IsNot Nothing, IIf(classTask.GetPage().Y = 10, StringTable.GetString(305102558), classTask.GetPage().X), IIf(classTask.GetPage() = Point.Empty, StringTable.GetString(305102558), classTask.GetPage().X & StringTable.GetString(305102536) & classTask.GetPage().Y))
                    .Cells.Item(StringTable.GetString(305101970)).Value = classTask.GetState().ToString
                End With
                GetTaskListGrid().Rows.Item(CInt(rowIndex)).Tag = classTask

                FormStep = 21
                '显示到定时器里面
                rowIndex = CStr(GetTaskManageGroup()._taskManagementGridView.Rows.Add(classTask.GetCaption(), classTask.GetCaseName(), classTask.GetKeyword(), IIf(classTask.GetPriceRange() = PointF.Empty, StringTable.GetString(305102583), classTask.GetPriceRange().X & StringTable.GetString(305102536) & classTask.GetPriceRange().Y), classTask.GetUrl(), IIf(classTask.ApiAcquisition IsNot Nothing, IIf(classTask.GetPage().Y = 10, StringTable.GetString(305102558), classTask.GetPage().X), IIf(classTask.GetPage() = Point.Empty, StringTable.GetString(305102558), classTask.GetPage().X & StringTable.GetString(305102536) & classTask.GetPage().Y))))
                GetTaskManageGroup()._taskManagementGridView.Rows.Item(CInt(rowIndex)).Tag = classTask
                ' The new task is saved with the same Ctrl-and-file rule as an edited task.
                classTask.SaveTaskConfig(My.Computer.Keyboard.CtrlKeyDown AndAlso File.Exists(StringTable.GetString(305085512)))
                MessageBox.Show(StringTable.GetString(305085480))
            End If
            FormStep = 22
            ' After either branch, a message from the string table followed by the case name is
            ' sent to the form.
            SendToForm(StringTable.GetString(305085495) & classTask.GetCaseName())
        Catch ex As Exception
            ' The error text joins a fixed prefix, the exception message, a fixed infix and
            ' FormStep, so a failure at FormStep 15 ends with 15.
            SendToForm(StringTable.GetString(305101337) & ex.Message & StringTable.GetString(305085450) & FormStep.ToString)
        End Try
    End Sub


End Module
