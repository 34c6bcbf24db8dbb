' Keeps one process-wide username and password in a single lazily created instance. getInstance
' creates that instance under a mutex, so concurrent first calls share one object, and getPassword
' reads the password through it.
Imports System.Threading

Public Class CredentialStorage
    Public Username As String
    Public Password As String
    Private Shared _singleton As CredentialStorage
    Private Shared _mu As Mutex = New Mutex()

    Private Sub New()
    End Sub

    Public Shared Function getInstance() As CredentialStorage
        _mu.WaitOne()
        Try
            If _singleton Is Nothing Then
                _singleton = New CredentialStorage
            End If
        Finally
            _mu.ReleaseMutex()
        End Try

        Return _singleton
    End Function

    Public Shared Function getPassword() As String
        Dim self As CredentialStorage
        self = getInstance()
        Return self.Password
    End Function

End Class
