' Declares an empty class with no fields, properties or methods.
Imports System.Data.SqlClient
Imports System.Web

Public Class INI___OBSOLETE

End Class
