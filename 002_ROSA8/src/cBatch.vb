' Builds the shared DataTable that batch and sensitivity runs fill in, and holds shared per-run
' Double values. The table gets one Double column for each output flag that is set, plus a
' trailing String FileName column. MakeTable must run before any code writes rows to dtMatrix,
' because each call replaces the table and its column set. Column order follows the sequence of
' the If blocks, not the numeric order of the flags, so code that fills or reads rows by position
' must match that sequence; reading by ColumnName avoids depending on it. The remaining shared
' fields have no logic here and stay at zero until something assigns them.
Option Strict Off
Option Explicit On

Imports System.Data

Public Class cBatch

#Region " Constructors "
#End Region

#Region " Shared Methods "

#Region " MakeTable "
    ''' <summary>
    ''' Shared, so there is one table per process. Every MakeTable call swaps in a new empty table,
    ''' and any reference still held to the old one keeps the old rows and columns.
    ''' </summary>
    Public Shared dtMatrix As DataTable

    '+ sub name:        MakeTable
    '+ class name:      cBatch
    '+ date created:    5/12/99
    '-------------------------------------------------------------------------------
    '+ history:         5/12/99 - Initial Design and Development.
    '+                  5/19/09 - added bOutputs(22) for P2 recovery vector
    '+                  3/11/10 - added bOutputs(23) for P2 feed pressure vector
    '-------------------------------------------------------------------------------
    '+ description:     Marshall the DT and its columns for sensitivity and
    '+                  batch calcs
    Public Shared Sub MakeTable(ByVal bOutputs() As Boolean)
        ' One DataColumn variable is reused, but each block assigns a New instance before adding
        ' it, because a single DataColumn cannot be added to a table twice or belong to two
        ' tables.
        Dim objColumn As DataColumn

        ' bOutputs must have at least 29 elements, since indexes 0 to 28 are all read. A shorter
        ' array throws IndexOutOfRangeException partway through and leaves dtMatrix as this new
        ' table with only the columns added so far.
        dtMatrix = New DataTable("batch")

        ' Each flag adds at most one Double column and a False flag just leaves it out, so with
        ' every flag False the table holds only FileName.
        If bOutputs(0) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "FeedTemp"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        ' Flag 7 is handled second, right after flag 0, so column order diverges from flag order.
        ' Example: with only flags 1 and 7 set, the columns are P1FF at position 0, FeedTDS at 1
        ' and FileName at 2.
        If bOutputs(7) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P1FF"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        ' Flag 21 is also taken out of sequence, so its column lands after P1FF and before FeedTDS
        ' rather than after flag 20.
        If bOutputs(21) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P2FF"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(1) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "FeedTDS"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(2) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "FeedBoron"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(3) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "SysPermFlow"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(4) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "SysPermTDS"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(5) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "SysPermB"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(6) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "SysRec"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        ' Flag 8 follows flag 6 directly here because flag 7 was already handled near the top.
        If bOutputs(8) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P1Rec"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(9) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "FeedP"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(10) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P1Flux"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(11) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P1pH"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(12) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P1Perm"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(13) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P1PermTDS"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(14) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P1Boron"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(15) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "FrontPermFlow"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(16) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "FrontPermTDS"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(17) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "FrontPermBoron"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(18) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "RearPermFlow"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(19) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "RearPermTDS"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(20) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "RearPermBoron"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        ' From here the flags run in order from 22 to 28, so these columns always follow every
        ' column set by flags 0 to 21.
        If bOutputs(22) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P2Rec"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(23) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "FeedP2"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(24) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P2Flux"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(25) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P2pH"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(26) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P2Perm"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(27) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P2PermTDS"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If
        If bOutputs(28) = True Then
            objColumn = New DataColumn
            With objColumn
                .DataType = Type.GetType("System.Double")
                .ColumnName = "P2Boron"
            End With
            dtMatrix.Columns.Add(objColumn)
        End If

        ' FileName is added unconditionally, is always the last column and is the only String
        ' column. With n flags set it sits at position n.
        objColumn = New DataColumn
        With objColumn
            .DataType = Type.GetType("System.String")
            .ColumnName = "FileName"
        End With
        dtMatrix.Columns.Add(objColumn)

    End Sub
#End Region

#End Region

#Region " Shared Variables "
    ''' <summary>
    ''' Nothing in this class sets or reads these split values, and MakeTable does not reset them,
    ''' so they keep their last value across calls.
    ''' </summary>
    Public Shared dFrontPermSplitFlow As Double
    Public Shared dFrontPermSplitTDS As Double
    Public Shared dFrontPermSplitBoron As Double
    Public Shared dRearPermSplitFlow As Double
    Public Shared dRearPermSplitTDS As Double
    Public Shared dRearPermSplitBoron As Double
    ''' <summary>
    ''' Each array is declared with upper bound 2, so it holds three elements at indexes 0 to 2, all
    ''' starting at zero.
    ''' </summary>
    Public Shared dPassPermBoron(2) As Double
    Public Shared dPassAvgFlux(2) As Double
    Public Shared dPassFeedPressure(2) As Double
    Public Shared dPassPermTDS(2) As Double
    Public Shared dPassPermFlow(2) As Double
#End Region

End Class
