''' <summary>
''' Maps a major and minor version number pair to an operating system name string taken from
''' OsNameTable. A single shared function uses nested Select Case blocks: the outer one picks the
''' major version and the inner one picks the minor version.
''' </summary>
Public Class OperatingSystem
    ''' <summary>
    ''' Majors 5, 6 and 10 with a listed minor map to their own entry. Any other pair, including an
    ''' unlisted minor of those majors, falls back to OsNameTable.gw.
    ''' </summary>
    Public Shared Function GetOSNameFromVersion(ByVal majorVersion As Integer, ByVal minorVersion As Integer) As String
        Select Case majorVersion
            Case 5
                Select Case minorVersion
                    Case 0
                        Return OsNameTable.gy()
                    Case 1
                        Return OsNameTable.he()
                    Case 2
                        Return OsNameTable.hd()
                    Case Else
                        ' Exit Select leaves only the inner Select, so control falls through to
                        ' the Return below. For example, (5, 3) ends at OsNameTable.gw.
                        Exit Select
                End Select

                Return OsNameTable.gw()
            Case 6
                Select Case minorVersion
                    Case 0
                        Return OsNameTable.hc()
                    Case 1
                        Return OsNameTable.gz()
                    Case 2
                        Return OsNameTable.ha()
                    Case 3
                        Return OsNameTable.hb()
                    Case Else
                        ' For example, (6, 4) reaches Case Else here and returns OsNameTable.gw
                        ' after the inner Select.
                        Exit Select
                End Select

                Return OsNameTable.gw()
            Case 10
                Select Case minorVersion
                    Case 0
                        Return OsNameTable.gx()
                    Case Else
                        Exit Select
                End Select

                Return OsNameTable.gw()
            Case Else
                ' Majors such as 4 or 11 return here without checking the minor version.
                Return OsNameTable.gw()
        End Select
    End Function
End Class
