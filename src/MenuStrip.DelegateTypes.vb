' Declares two parameterless Sub delegate types in the MenuStrip form class.
Imports MySql.Data.MySqlClient
Imports System.Data.SQLite

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    Private Delegate Sub delegate_deleteMySQL()

    Private Delegate Sub delegate_fillAutocomplete()

End Class
