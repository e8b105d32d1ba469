' Looks up localized UI strings from the MultiLang resources in this assembly. The module
' constructor builds the ResourceManager before any member is first used, and ml_UseCulture sets
' the UI culture that later lookups follow.
Option Explicit On
Imports System.Resources
Imports System.Reflection
Imports System.Threading
Imports System.Globalization
Imports System.io
Module MLString
    Dim RootNamespace As String = "BELLAZA"
    ' default =  "" = root-level MultiLang.resx/.fr.resx/.it.resx
    '            "" = no language dependant values             

    Dim ResMgr As ResourceManager ' instance of resource manager

    Public SupportedCultures() As String = {"en", "fr", "it", "ru", "tr", "sl", "lt"}
    ' list of supported cultures (for app UI)

    Sub New()
        If RootNamespace.Length > 0 Then
            ResMgr = New ResourceManager(RootNamespace & ".MultiLang", System.Reflection.Assembly.GetExecutingAssembly)
        Else
            ResMgr = New ResourceManager("MultiLang", System.Reflection.Assembly.GetExecutingAssembly)
        End If
        ' Create a resource manager

    End Sub

    Public Sub ml_UseCulture(ByVal ci As CultureInfo)
        ' application's language/culture
        Thread.CurrentThread.CurrentUICulture = ci
    End Sub

    Function ml_string(ByVal StringID As Integer, Optional ByVal Text As String = "") As String
        Return (ml_resource(StringID))
    End Function


    Function ml_resource(ByVal StringID As Integer) As String
        ' Resource keys are an underscore plus the number, so 12 looks up _12. A missing key
        ' returns Nothing.
        Return (ResMgr.GetString("_" & StringID.ToString()))
    End Function


End Module
