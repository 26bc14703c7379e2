''' <summary>
''' Reads and writes single values of an INI file (the product's settings file, Rubbish.ini).
''' </summary>
Public Class INIAccess

    ''' <summary>
    ''' A missing file gives DefaultValue without parsing, and the ?( lookup also turns a missing
    ''' section or key into DefaultValue.
    ''' </summary>
    Public Function INIRead(ByVal FileName As String, ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        If Not File.Exists(FileName) Then Return DefaultValue
        Dim Data As IniData = New FileIniDataParser().ReadFile(FileName, Encoding.UTF8)
        Return If(Data(Section)?(Key), DefaultValue)
    End Function

    Public Sub INIWrite(ByVal FileName As String, ByVal Section As String, ByVal Key As String, ByVal Value As String)
        Dim Parser As New FileIniDataParser
        ' Each write reads the whole file, changes one key and rewrites all of it. A missing file
        ' starts from empty data.
        Dim Data As IniData = If(File.Exists(FileName), Parser.ReadFile(FileName, Encoding.UTF8), New IniData)
        ' This makes sure the section exists before the key is set in it.
        Data.Sections.AddSection(Section)
        Data(Section)(Key) = Value
        ' The file is written as UTF-8 without a byte-order mark.
        Parser.WriteFile(FileName, Data, New UTF8Encoding(False))
    End Sub
End Class

Public Module modINIAccess
    ''' <summary>
    ''' This is the shared instance behind clsPSettingsINI's GetValue and SetValue, so it must be
    ''' assigned before any settings are read or written.
    ''' </summary>
    Public INIAcc As INIAccess
End Module
