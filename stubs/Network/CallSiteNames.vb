' Members the parts call under hidden names, joined only by what their call sites show (DESIGN.md,
' stand-in 7): a global module, so the unqualified calls bind here. Each hands on to the stand-in of
' the Windows function whose shape its call sites have.
Imports WindowsNetwork

Public Module CallSiteNames

    ''' <summary>002 ADConnectionManager: (name, flags, force), cancelling this machine's connection to \\server (the shape of mpr's WNetCancelConnection2).</summary>
    Public Function InSQMZ(ByVal name As String, ByVal flags As Integer, ByVal force As Boolean) As Integer
        Return Mpr.WNetCancelConnection2(name, flags, force)
    End Function

End Module
