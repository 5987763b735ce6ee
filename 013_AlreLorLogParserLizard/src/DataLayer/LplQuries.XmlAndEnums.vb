Imports System.IO

Namespace DataLayer
    Partial Public Class LplQuries

        ''' <summary>
        ''' The chart kind stored in fld_ChartType.
        ''' </summary>
        Public Enum ChartTypes
            None = 0
            NewChart = 1
        End Enum

        ''' <summary>
        ''' The view flags stored in fld_Flags, under the names the query window uses; each one is the
        ''' same bit as its QueryFlags value.
        ''' </summary>
        <Flags>
        Public Enum QueryFlagsEnum
            ShowGrid = QueryFlags.DisplayGrid
            ShowChart = QueryFlags.DisplayChart
            ShowDashboard = QueryFlags.DisplayDashboard
            HideQueryText = QueryFlags.HideEditor
        End Enum

        Private Const XmlSetName As String = "LplQuery"
        Private Const XmlTableName As String = "Query"

        ''' <summary>
        ''' The rows as DataSet XML (the .lplquery file format).
        ''' </summary>
        Public Function ToXml(mode As XmlWriteMode) As String
            Dim ds As New DataSet(XmlSetName)
            Dim t = DataTable.Copy()
            t.TableName = XmlTableName
            ds.Tables.Add(t)
            Using sw As New StringWriter()
                ds.WriteXml(sw, mode)
                Return sw.ToString()
            End Using
        End Function

        ''' <summary>
        ''' Loads the rows of a .lplquery file into this entity's typed columns and makes the first
        ''' one current.
        ''' </summary>
        Public Sub FromXml(xml As String)
            If DataTable Is Nothing Then
                AddNew()
                DataTable.Rows.Clear()
            End If
            Dim t = DataTable
            t.TableName = XmlTableName
            Dim ds As New DataSet(XmlSetName)
            ds.Tables.Add(t)
            Using sr As New StringReader(xml)
                ds.ReadXml(sr, XmlReadMode.IgnoreSchema)
            End Using
            ds.Tables.Remove(t)
            Rewind()
        End Sub

        ''' <summary>
        ''' The input-format column that older query files carry; empty when the table has none.
        ''' </summary>
        Public Property sfld_InputFormat As String
            Get
                If DataTable Is Nothing OrElse Not DataTable.Columns.Contains("InputFormat") OrElse IsColumnNull("InputFormat") Then Return ""
                Return CStr(GetColumn("InputFormat"))
            End Get
            Set(value As String)
                If DataTable Is Nothing OrElse Not DataTable.Columns.Contains("InputFormat") Then Return
                If String.IsNullOrEmpty(value) Then SetColumnNull("InputFormat") Else SetColumn("InputFormat", value)
            End Set
        End Property
    End Class
End Namespace
