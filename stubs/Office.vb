' Stand-in for Microsoft Office's shared library (Microsoft.Office.Core), part of Excel, a host program
' that cannot run here: the types that Expo names, with only the members it calls.
Namespace Microsoft.Office.Core

    Public Enum MsoAppLanguageID
        msoLanguageIDInstall = 1
    End Enum

    Public Enum MsoLanguageID
        msoLanguageIDItalian = 1040
    End Enum

    Public Class LanguageSettings
        ' The language of this PC: the current culture's locale id (1040 for Italian).
        Public ReadOnly Property LanguageID(ByVal Id As MsoAppLanguageID) As Integer
            Get
                Return Globalization.CultureInfo.CurrentCulture.LCID
            End Get
        End Property
    End Class

End Namespace
