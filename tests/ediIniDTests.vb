' ediIniD's jobs, used as a caller does, on temporary INI files.
Public Class ediIniDTests
    Implements IDisposable

    ''' <summary>
    ''' GetTempFileName creates an empty file, so each test starts from an empty INI; Dispose
    ''' removes it after the test.
    ''' </summary>
    Private ReadOnly m_strPath As String = IO.Path.GetTempFileName()

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(m_strPath)
    End Sub

    <Fact>
    Public Sub PutThenGet_ReplacesTheValueInItsOneLine()
        Dim objIni As New ZenvaVex.ediIniD(m_strPath)
        objIni.gsub_putIni("接続", "host", "localhost")
        Assert.Equal("localhost", objIni.gfnc_strGetIni("接続", "host"))
        objIni.gsub_putIni("接続", "host", "ホスト")
        Assert.Equal("ホスト", objIni.gfnc_strGetIni("接続", "host"))
        ' The second put replaced the value in place, leaving just the header and one key line
        ' rather than a duplicate entry.
        Assert.Equal({"[接続]", "host=ホスト"}, IO.File.ReadAllLines(m_strPath))
    End Sub

    <Fact>
    Public Sub SectionNames_InFileOrder()
        IO.File.WriteAllText(m_strPath, "[b]
x=1
[a]
[c]")
        ' Blank padding elements are filtered out; the order follows the file, even for sections
        ' without keys.
        Assert.Equal({"b", "a", "c"}, Array.FindAll(New ZenvaVex.ediIniD(m_strPath).gfnc_strGetSectionNames(), Function(s) s.Trim() <> ""))
    End Sub

    <Fact>
    Public Sub KeyNames_AreTheLinesOfOneSection()
        IO.File.WriteAllText(m_strPath, "[a]
x=1
; note

y=2
[b]
z=3")
        ' The comment and empty lines drop out, and each element is the whole "key=value" line,
        ' not the bare key.
        Assert.Equal({"x=1", "y=2"}, Array.FindAll(New ZenvaVex.ediIniD(m_strPath).gfnc_strGetKeyNames("a"), Function(s) s.Trim() <> ""))
    End Sub

    <Fact>
    Public Sub Get_MissingKeySectionOrFile_GivesTheDefault()
        IO.File.WriteAllText(m_strPath, "[a]
x=1")
        Dim objIni As New ZenvaVex.ediIniD(m_strPath)
        Assert.Equal("d", objIni.gfnc_strGetIni("a", "y", "d"))
        Assert.Equal("d", objIni.gfnc_strGetIni("b", "x", "d"))
        ' With no default given, the missing key yields an empty string.
        Assert.Equal("", objIni.gfnc_strGetIni("b", "x"))
        Assert.Equal("d", New ZenvaVex.ediIniD(m_strPath & ".none").gfnc_strGetIni("a", "x", "d"))
    End Sub

    <Fact>
    Public Sub Get_LongValue_IsCutTo254()
        Dim objIni As New ZenvaVex.ediIniD(m_strPath)
        objIni.gsub_putIni("a", "x", New String("v"c, 300))
        ' A 300-character value is stored but read back as its first 254 characters.
        Assert.Equal(New String("v"c, 254), objIni.gfnc_strGetIni("a", "x"))
    End Sub

End Class
