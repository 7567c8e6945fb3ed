Imports System
Imports System.IO
Imports System.IO.Path
Imports System.Web
Imports System.CodeDom.Compiler



#Disable Warning BC42105 ' 函数没有所有路径返回值
Partial Public Module AppUtilities

    ''' <summary>
    ''' Compiles the sources as one Visual Basic library and returns the compiler results. Compile
    ''' errors come back inside the results, while any exception is shown to the user and returns
    ''' Nothing.
    ''' </summary>
    Public Function CompileSource(ByVal references() As String, ByVal sources() As String) As System.CodeDom.Compiler.CompilerResults
        Try
            Dim dllPath As String = System.IO.Path.GetTempFileName
            ' Turns the temporary name into a .dll path, so that tmpA1.tmp becomes tmpA1.dll.
            dllPath = dllPath.Replace(System.IO.Path.GetExtension(dllPath), ".dll")

            Dim provider = CodeDomProvider.CreateProvider("VisualBasic")
            Dim Results As CompilerResults = Nothing
            If provider IsNot Nothing Then
                Dim param As CompilerParameters = CType(IIf(references Is Nothing, New CompilerParameters(), New CompilerParameters(references)), CompilerParameters)
                param.GenerateExecutable = False
                param.OutputAssembly = dllPath
                param.GenerateInMemory = True
                param.TreatWarningsAsErrors = False
                param.GenerateInMemory = True
                Results = provider.CompileAssemblyFromSource(param, sources)

                ' Errors are only written to debug output, so callers must check Results.Errors
                ' themselves.
                If Results.Errors.Count > 0 Then
                    For Each compilerError As CompilerError In Results.Errors
                        Debug.Print("{0}", compilerError.ToString)
                    Next
                End If
                ' The output file is removed after compiling, while the assembly is generated in
                ' memory.
                System.IO.File.Delete(dllPath)
            End If
            Return Results
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
End Module
#Enable Warning BC42105 ' 函数没有所有路径返回值
