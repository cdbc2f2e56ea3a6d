Imports System.Globalization
Imports System.Threading
Imports System.Resources
Imports System.Reflection
Module MLString

    ' Warning: IntelliSense will not work if the hardcoded root 
    ' namespace is missing or invalid. Replace <RootNamespace> by 
    ' the default namespace for your project (see Project Properties).
    Dim RootNamespace As String = "BacktestingXLLibrary"

    ' Change the supported cultures (if you are on Edition with
    ' multi language support).
    Public SupportedCultures() As String = {"en", "ru" }

    Public Sub ml_UseCulture(ci As CultureInfo)
        ' Affects only the calling thread.
        Thread.CurrentThread.CurrentUICulture = ci
    End Sub

    Public Function ml_string(StringID As Integer, Optional Text As String = "") As String
        Return ml_resource(StringID)
    End Function

    Public Function ml_resource(StringID As Integer) As String
        ' Resource names are the ID with a leading underscore, so 12 looks up "_12" in the current
        ' UI culture.
        Return ResMgr.GetString("_" + StringID.ToString())
    End Function

    Dim ResMgr As ResourceManager
    ''' <summary>
    ''' The base name must match the embedded MultiLang resource's full name, or every lookup fails.
    ''' </summary>
    Sub New()
        If RootNamespace.Length > 0 Then
            ResMgr = New ResourceManager(RootNamespace + ".MultiLang", Assembly.GetExecutingAssembly)
        Else
            ResMgr = New ResourceManager("MultiLang", Assembly.GetExecutingAssembly)
        End If
    End Sub

End Module
