' Carries one result: a Pos value, a success flag and error text.
Imports System
Imports System.Data.SqlClient



Public Class BradaDexResultado

    Public Pos As String
    Public Exito As Boolean
    Public ErrorMensaje As String
End Class
