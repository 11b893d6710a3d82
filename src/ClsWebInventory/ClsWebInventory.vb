Imports POSMySQL.POSControl

Namespace ClsWebInventory

    Public Class Shop_Data
        Public InventoryID As Integer
        Public InventoryName As String
    End Class

    Public Class PropertyValue_Data
        Public PrintDefaultCystalOrPrintOtherCystal As Integer
    End Class

    Public Class ListItem_Data
        Public Value As Integer
        Public Text As String
    End Class

    Public Class DropDownListDate_Data
        Public Value As Integer
        Public Text As String
    End Class

    Public Class Staff_Data
        Public StaffFirstName As String
        Public StaffLastName As String
    End Class

    Public Class Shops

        ' The inventories the staff role works with: every inventory, for a role that exists.
        Public Shared Function InventoryDefault(ByVal db As CDBUtil, ByVal conn As MySqlConnection, ByVal staffRoleID As Integer, ByRef shopList As List(Of Shop_Data), ByRef msg As String) As Boolean
            Dim dt As DataTable = db.List("SELECT i.InventoryID, i.InventoryName FROM inventory i, staffrole r WHERE r.StaffRoleID = @p0 ORDER BY i.InventoryID", conn, staffRoleID)
            ' An empty inventory table also lands here with the same message.
            If dt.Rows.Count = 0 Then
                msg = "No inventory for staff role " & staffRoleID
                Return False
            End If
            ' Rows are appended to shopList, which the caller must already have created; the list
            ' is not cleared, so calling twice doubles its entries.
            For Each row As DataRow In dt.Rows
                shopList.Add(New Shop_Data With {.InventoryID = row("InventoryID"), .InventoryName = row("InventoryName")})
            Next
            Return True
        End Function

        Public Shared Function GetPropertyValue(ByVal db As CDBUtil, ByVal conn As MySqlConnection) As PropertyValue_Data
            Dim prop As New PropertyValue_Data
            Dim dt As DataTable = db.List("SELECT PrintDefaultCystalOrPrintOtherCystal FROM property", conn)
            ' Only the first property row is read; with no row the field stays 0.
            If dt.Rows.Count > 0 Then prop.PrintDefaultCystalOrPrintOtherCystal = dt.Rows(0)(0)
            Return prop
        End Function

        ' Date lists; each starts with -1 ("-"), the value for no date.
        Public Class DropDownListDate

            ''' <summary>
            ''' A fresh list on every call, whose first entry is the -1 item.
            ''' </summary>
            Private Shared Function NewList() As List(Of DropDownListDate_Data)
                Return New List(Of DropDownListDate_Data) From {New DropDownListDate_Data With {.Value = -1, .Text = "-"}}
            End Function

            ' Last year, this year and the years after it, count in all; Thai shows the Buddhist year.
            Public Shared Function Year(ByVal langID As Integer, ByVal count As Integer) As List(Of DropDownListDate_Data)
                Dim list As List(Of DropDownListDate_Data) = NewList()
                ' The loop runs count times starting at last year: count 3 gives last year, this
                ' year and next year, count 1 gives only last year, and 0 or less adds nothing
                ' after "-". For langID 2 the Value stays the Gregorian year and only the Text
                ' adds 543.
                For y As Integer = Now.Year - 1 To Now.Year + count - 2
                    list.Add(New DropDownListDate_Data With {.Value = y, .Text = If(langID = 2, y + 543, y)})
                Next
                Return list
            End Function

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim list As List(Of DropDownListDate_Data) = NewList()
                ' langID 2 takes twelve Thai month names split on spaces; any other language takes
                ' the invariant culture's English names, whose array has a thirteenth empty entry
                ' that the loop never reaches.
                Dim names() As String = If(langID = 2, "มกราคม กุมภาพันธ์ มีนาคม เมษายน พฤษภาคม มิถุนายน กรกฎาคม สิงหาคม กันยายน ตุลาคม พฤศจิกายน ธันวาคม".Split(" "c), System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat.MonthNames)
                For m As Integer = 1 To 12
                    list.Add(New DropDownListDate_Data With {.Value = m, .Text = names(m - 1)})
                Next
                Return list
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim list As List(Of DropDownListDate_Data) = NewList()
                ' Always 31 days, whatever the month; the list itself never checks a day against a
                ' month.
                For d As Integer = 1 To 31
                    list.Add(New DropDownListDate_Data With {.Value = d, .Text = d})
                Next
                Return list
            End Function

        End Class

    End Class

    Public Class Documents

        ''' <summary>
        ''' The values match the BatchStatus codes used on documentbatch; langID 2 gives Thai text,
        ''' and any other value gives English.
        ''' </summary>
        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            Dim thai As Boolean = (langID = 2)
            Return New List(Of ListItem_Data) From {
                New ListItem_Data With {.Value = 1, .Text = If(thai, "กำลังดำเนินการ", "Working")},
                New ListItem_Data With {.Value = 2, .Text = If(thai, "อนุมัติแล้ว", "Approved")},
                New ListItem_Data With {.Value = 99, .Text = If(thai, "ยกเลิก", "Cancelled")}}
        End Function

        ' Stock of each material in the inventory at toDate, in its small unit: the sum of its movements up to that day.
        Public Shared Function CurrentStock(ByVal db As CDBUtil, ByVal conn As MySqlConnection, ByVal fromDate As Date, ByVal toDate As Date, ByVal inventoryID As Integer) As DataTable
            ' LoadDocumentBatchDetail filters this table on productid and reads qty, so the
            ' aliases must stay; a material with no movement has no row at all.
            Return db.List("SELECT MaterialID AS productid, SUM(Amount) AS qty FROM stockmovement WHERE InventoryID = @p0 AND MovementDate <= @p1 GROUP BY MaterialID", conn, inventoryID, toDate.Date)
        End Function

    End Class

    Public Class Staffs

        ''' <summary>
        ''' staffData is replaced only when the staff is found; on False it is left as passed and
        ''' msg holds the reason.
        ''' </summary>
        Public Shared Function StaffInfo(ByVal db As CDBUtil, ByVal conn As MySqlConnection, ByVal staffID As Integer, ByRef staffData As Staff_Data, ByRef msg As String) As Boolean
            Dim dt As DataTable = db.List("SELECT StaffFirstName, StaffLastName FROM staffs WHERE StaffID = @p0", conn, staffID)
            If dt.Rows.Count = 0 Then
                msg = "Staff " & staffID & " not found"
                Return False
            End If
            staffData = New Staff_Data With {.StaffFirstName = dt.Rows(0)("StaffFirstName"), .StaffLastName = dt.Rows(0)("StaffLastName")}
            Return True
        End Function

    End Class

End Namespace
