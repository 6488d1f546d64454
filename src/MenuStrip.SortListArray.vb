' Compares objects by their string forms, ignoring case, in ascending order by default or
' descending when constructed with False, wherever an IComparer is accepted.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.SQLite

Imports System.Xml.Serialization

Imports MySql.Data.Types
Imports MySql.Data.MySqlClient

Partial Public Class MenuStrip
    Inherits System.Windows.Forms.Form

    Public Class SortListArray
        Implements IComparer

        Private _Ascending As Boolean = True

        Sub New()
        End Sub

        Sub New(ByVal Ascending As Boolean)
            _Ascending = Ascending
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            If (_Ascending = True) Then
                Return New CaseInsensitiveComparer().Compare(x.ToString, y.ToString)
            End If
            ' Descending order swaps the arguments instead of negating the result, so "b" against
            ' "A" returns a negative value and "b" sorts first.
            Return New CaseInsensitiveComparer().Compare(y.ToString, x.ToString)
        End Function

    End Class
End Class
