' Reports whether an Active Directory path exists; a False lookup and any exception both yield
' False.
Imports System.DirectoryServices

Public Class UtilsAD

    Public Shared Function DirectoryExists(ByVal adPath As String) As Boolean
        Try
            If DirectoryEntry.Exists(adPath) Then
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function


End Class
