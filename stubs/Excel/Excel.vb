' Stand-in for Excel's interop assembly (Excel is a whole program, and no interop package is
' served here): the workbook calls that the program makes, handed on to NPOI, so that what is
' saved is a real .xls workbook.
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Public Class Application
    Public DisplayAlerts As Boolean = True
    Public ReadOnly Workbooks As New Workbooks

    Public Sub Quit()
        Workbooks.books.Clear()
    End Sub
End Class

Public Class Workbooks
    Friend ReadOnly books As New List(Of Workbook)

    ''' <summary>A new workbook with one worksheet, "Sheet1".</summary>
    Public Function Add() As Workbook
        Dim book As New Workbook(New HSSFWorkbook)
        book.Sheets.Add()
        books.Add(book)
        Return book
    End Function

    Public Function Open(ByVal filename As String) As Workbook
        Dim book As Workbook
        Using stream As New FileStream(filename, FileMode.Open, FileAccess.Read)
            book = New Workbook(New HSSFWorkbook(stream))
        End Using
        book.path = filename
        books.Add(book)
        Return book
    End Function

    ''' <summary>The open workbooks, counted from 1.</summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As Workbook
        Get
            Return books(index - 1)
        End Get
    End Property
End Class

Public Class Workbook
    Friend path As String
    Public ReadOnly Sheets As Sheets
    Private ReadOnly book As HSSFWorkbook

    Friend Sub New(ByVal book As HSSFWorkbook)
        Me.book = book
        Sheets = New Sheets(book)
    End Sub

    Public Sub SaveAs(ByVal filename As String)
        path = filename
        Save()
    End Sub

    Public Sub Save()
        Using stream As New FileStream(path, FileMode.Create, FileAccess.Write)
            book.Write(stream)
        End Using
    End Sub

    Public Sub Close(Optional ByVal SaveChanges As Boolean = False)
        If SaveChanges Then Save()
    End Sub
End Class

Public Class Sheets
    Private ReadOnly book As HSSFWorkbook

    Friend Sub New(ByVal book As HSSFWorkbook)
        Me.book = book
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return book.NumberOfSheets
        End Get
    End Property

    ''' <summary>The worksheets, counted from 1.</summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As Worksheet
        Get
            Return New Worksheet(book, book.GetSheetAt(index - 1))
        End Get
    End Property

    ''' <summary>A new worksheet named "SheetN", with the first N that is free.</summary>
    Public Function Add() As Worksheet
        Dim n As Integer = 1
        Do While book.GetSheet("Sheet" & n) IsNot Nothing
            n += 1
        Loop
        Return New Worksheet(book, book.CreateSheet("Sheet" & n))
    End Function
End Class

Public Class Worksheet
    Private ReadOnly book As HSSFWorkbook
    Private ReadOnly sheet As ISheet

    Friend Sub New(ByVal book As HSSFWorkbook, ByVal sheet As ISheet)
        Me.book = book
        Me.sheet = sheet
    End Sub

    Public Property Name As String
        Get
            Return sheet.SheetName
        End Get
        Set(ByVal value As String)
            ' Excel refuses a name of over 31 characters, where NPOI would cut it.
            If value.Length > 31 Then Throw New ArgumentException("A sheet name has at most 31 characters: " & value)
            book.SetSheetName(book.GetSheetIndex(sheet), value)
        End Set
    End Property

    Public Sub Delete()
        book.RemoveSheetAt(book.GetSheetIndex(sheet))
    End Sub

    ''' <summary>The cell at a row and column counted from 1; assigning to it sets its value.</summary>
    Public Property Cells(ByVal row As Integer, ByVal column As Integer) As Object
        Get
            Return New Range(sheet, row, column)
        End Get
        Set(ByVal value As Object)
            Call New Range(sheet, row, column).SetValue(value)
        End Set
    End Property
End Class

Public Class Range
    Private ReadOnly cell As ICell

    Friend Sub New(ByVal sheet As ISheet, ByVal row As Integer, ByVal column As Integer)
        Dim sheetRow As IRow = If(sheet.GetRow(row - 1), sheet.CreateRow(row - 1))
        cell = If(sheetRow.GetCell(column - 1), sheetRow.CreateCell(column - 1))
    End Sub

    Public Property Value As Object
        Get
            Return cell.StringCellValue
        End Get
        Set(ByVal value As Object)
            SetValue(value)
        End Set
    End Property

    Friend Sub SetValue(ByVal value As Object)
        cell.SetCellValue(CStr(value))
    End Sub
End Class
