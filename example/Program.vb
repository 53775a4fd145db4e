' The library's start: Example INIFILE put SECTION KEY VALUE | get SECTION KEY [DEFAULT] | sections | keys SECTION
Module Program

    Sub Main(ByVal strArgs As String())

        Dim objIni As New ZenvaVex.ediIniD(strArgs(0))

        Select Case strArgs(1)
            Case "put"
                objIni.gsub_putIni(strArgs(2), strArgs(3), strArgs(4))
            Case "get"
                Console.WriteLine(objIni.gfnc_strGetIni(strArgs(2), strArgs(3), If(strArgs.Length > 4, strArgs(4), "")))
            Case "sections"
                msub_WriteList(objIni.gfnc_strGetSectionNames())
            Case "keys"
                msub_WriteList(objIni.gfnc_strGetKeyNames(strArgs(2)))
        End Select

    End Sub

    ' The padding at the arrays' end (empty or blank elements) is left out.
    Private Sub msub_WriteList(ByVal strArray As String())
        For Each strItem As String In strArray
            If strItem.Trim() <> "" Then Console.WriteLine(strItem)
        Next
    End Sub

End Module
