' Stand-in for CKRVBRCONTROL, the maker's wrapper over the report engine (AdvanceSoftware.VBReport)
' and the printer. It lays the cells the code sets out page by page and, in place of the save
' dialog or the printer, writes the finished report as <save name>.csv (UTF-8) in the current
' folder: per page a line of its header cells, then one line per detail row in row order.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace AdvanceSoftware.VBReport
    ''' <summary>The engine's report document; the code only holds it as a field type.</summary>
    Public Class CellReport
    End Class
End Namespace

Namespace CKRVBRCONTROL

    Public Class CkrVbrControl
        Private ReadOnly _saveName As String

        ''' <summary>Held as Object: the code only sets Nothing, and so the report is written where WPF does not load.</summary>
        Public Property OwnerWindow As Object
        Public Property IsPrintMode As CKRBASELIBRARY.CkrDefinition.ENM_PRINT_MODE
        Public Property IsShowSaveDialog As Boolean
        Public ReadOnly Property VbReportCtrl As CkrVbrControlClass
        ''' <summary>A page holds 40 details of one row each.</summary>
        Public ReadOnly Property PageMeisaiCount As Integer = 40
        Public ReadOnly Property MeisaiRowCount As Integer = 1

        Public Sub New(ByVal reportName As String, ByVal saveName As String, ByVal bOption As Boolean)
            _saveName = saveName
        End Sub

        Public Function XlsPrintStart() As Boolean
            _VbReportCtrl = New CkrVbrControlClass
            Return True
        End Function

        Public Function XlsPrintMain() As Boolean
            File.WriteAllLines(_saveName & ".csv", VbReportCtrl.Lines(), New UTF8Encoding(False))
            Return True
        End Function

        Public Sub Close()
            _VbReportCtrl = Nothing
        End Sub
    End Class

    Public Class CkrVbrControlClass
        Private Class Page
            Public ReadOnly Header As New List(Of String)
            Public ReadOnly Rows As New SortedDictionary(Of Integer, List(Of String))
        End Class

        Private ReadOnly _pages As New List(Of Page)
        Private _current As New Page

        Public Sub ReportStart()
            _pages.Clear()
            _current = New Page
        End Sub

        ''' <summary>The engine opens its template here; the stand-in has none.</summary>
        Public Sub ReportFile()
        End Sub

        Public Sub PageStart(ByVal sheetName As String, ByVal pageName As String)
            _current = New Page
        End Sub

        ''' <summary>Names the sheet in the engine's file; a CSV file has no sheets.</summary>
        Public Sub PageName(ByVal name As String)
        End Sub

        ''' <summary>Repeats the template's title rows in the engine; the header line does that here.</summary>
        Public Sub PageRepeat(ByVal count As Integer)
        End Sub

        ''' <summary>Fixes the current page and starts the next one.</summary>
        Public Sub PageNext()
            _pages.Add(_current)
            _current = New Page
        End Sub

        Public Sub PageEnd()
        End Sub

        Public Sub ReportEnd()
        End Sub

        Public Sub SetCellValue(ByVal key As String, ByVal value As Object)
            _current.Header.Add(Text(value))
        End Sub

        Public Sub SetCellValue(ByVal key As String, ByVal value As Object, ByVal x As Integer, ByVal y As Integer)
            If Not _current.Rows.ContainsKey(y) Then _current.Rows(y) = New List(Of String)
            _current.Rows(y).Add(Text(value))
        End Sub

        Friend Function Lines() As IEnumerable(Of String)
            Dim result As New List(Of String)
            For Each p As Page In _pages
                result.Add(String.Join(",", p.Header))
                For Each row As List(Of String) In p.Rows.Values
                    result.Add(String.Join(",", row))
                Next
            Next
            Return result
        End Function

        Private Shared Function Text(ByVal value As Object) As String
            Dim s As String = Convert.ToString(value, CultureInfo.InvariantCulture)
            If s.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return s
            Return """" & s.Replace("""", """""") & """"
        End Function
    End Class

End Namespace
