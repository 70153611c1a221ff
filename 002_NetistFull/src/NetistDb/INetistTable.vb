Option Explicit On
Imports System.Data.SQLite

Namespace NetistDb
''' <summary>
''' Common functionality for a database table of Netist projects.
''' </summary>
Public Interface INetistTable

    Sub BindToDgv(dgv As DataGridView, bs As BindingSource)

    ''' <summary>
    ''' Omitting CreateAllCommands passes True; the caller supplies connection and transaction.
    ''' </summary>
    Function BuildDatabaseAdapter(connection As SQLiteConnection, ts As SQLiteTransaction, Optional CreateAllCommands As Boolean = True) As SQLiteDataAdapter

End Interface
End Namespace
