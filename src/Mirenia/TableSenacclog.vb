' Builds SQL Server statements to inspect and rebuild the primary key of the senacclog table.
' SqlIsPK_V1 returns a row only when that table's PK constraint has a_sqn as its third key column.
' SqlDropPK drops the constraint named PK_senacclog. SqlAddPK_V2 re-creates it as a clustered key
' over the seven columns listed by SqlPkFields.
Namespace Mirenia
Public Class TableSenacclog
    Private mTable As String = "senacclog"
    Private mPK As String = "PK_senacclog"

    Public Function SqlIsPK_V1() As String
        Dim Sql As String
        Sql = ""
        Sql = " SELECT TOP 1 1"
        Sql &= " FROM sys.key_constraints AS cst"
        Sql &= " INNER JOIN sys.columns AS cls ON cls.object_id = cst.parent_object_id"
        Sql &= " AND cls.name = 'a_sqn'"
        Sql &= " INNER JOIN sys.index_columns AS idx"
        Sql &= "  ON idx.object_id = cst.parent_object_id"
        Sql &= " AND idx.index_id = cst.unique_index_id"
        Sql &= " AND idx.column_id = cls.column_id"
        ' key_ordinal counts from 1, so this matches a_sqn in third place. The V2 key puts a_sqn
        ' fifth, so the check finds no row once SqlAddPK_V2 has run.
        Sql &= " AND idx.key_ordinal = 3"
        Sql &= " WHERE cst.type = 'PK'"
        ' The object is looked up by name alone, taking the first sys.objects row called
        ' senacclog.
        Sql &= " AND cst.parent_object_id IN (SELECT TOP 1 object_id FROM sys.objects WHERE name = '" & mTable & "')"
        Return Sql
    End Function
    Public Function SqlDropPK() As String
        Dim Sql As String
        Sql = "ALTER TABLE " & mTable
        Sql &= " DROP CONSTRAINT " & mPK
        Return Sql
    End Function
    Public Function SqlAddPK_V2() As String
        Dim Sql As String
        Sql = "ALTER TABLE [" & mTable & "] ADD " & SqlCONSTRAINT_V2()
        Return Sql
    End Function
    Public Function SqlCONSTRAINT_V2() As String
        Dim Sql As String
        Sql = "CONSTRAINT [" & mPK & "] PRIMARY KEY CLUSTERED"
        Sql &= SqlPkFields(False)
        ' SqlPkFields ends with ')', and the WITH clause follows it directly.
        Sql &= "WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON)"
        Return Sql
    End Function
    Public Function SqlPkFields(isMdb As Boolean) As String
        Dim Sql As String
        Sql = ""
        ' With isMdb True the columns carry no sort keyword; otherwise "ASC" is appended straight
        ' after each bracketed name.
        Dim asc As String = If(isMdb, "", "ASC").ToString
        Sql &= " ("
        Sql &= "  [a_day]" & asc
        Sql &= ", [a_time]" & asc
        Sql &= ", [a_mcn]" & asc
        Sql &= ", [a_jcd]" & asc
        Sql &= ", [a_sqn]" & asc
        Sql &= ", [a_hd]" & asc
        Sql &= ", [a_frm]" & asc
        Sql &= ")"
        Return Sql
    End Function

End Class
End Namespace
