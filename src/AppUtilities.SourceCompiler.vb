Imports System
Imports System.IO
Imports System.IO.Path
Imports System.Web
Imports System.CodeDom.Compiler



#Disable Warning BC42105 ' 函数没有所有路径返回值
Partial Public Module AppUtilities

    Public Function CompileSource(ByVal sRefAssembly() As String, ByVal sCodeSource() As String) As System.CodeDom.Compiler.CompilerResults
        Try
            Dim sPath As String = System.IO.Path.GetTempFileName
            sPath = sPath.Replace(System.IO.Path.GetExtension(sPath), ".dll")

            Dim provider = CodeDomProvider.CreateProvider("VisualBasic")
            Dim bRet As Boolean = False
            Dim Results As CompilerResults = Nothing
            If provider IsNot Nothing Then
                Dim param As CompilerParameters = CType(IIf(sRefAssembly Is Nothing, New CompilerParameters(), New CompilerParameters(sRefAssembly)), CompilerParameters)
                param.GenerateExecutable = False
                param.OutputAssembly = sPath
                param.GenerateInMemory = True
                param.TreatWarningsAsErrors = False
                param.GenerateInMemory = True
                Results = provider.CompileAssemblyFromSource(param, sCodeSource)

                If Results.Errors.Count > 0 Then
                    For Each a As CompilerError In Results.Errors
                        Debug.Print("{0}", a.ToString)
                    Next
                End If
                System.IO.File.Delete(sPath)
            End If
            Return Results
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
End Module
#Enable Warning BC42105 ' 函数没有所有路径返回值
