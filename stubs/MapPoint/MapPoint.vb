' Stand-in for the MapPoint object model (MapPoint namespace): the map, its data layers as read from the
' tab-delimited files the program writes, how each layer is to be shown, page setup, symbols and printing.
' Nothing is geocoded or drawn as a map. Not the vendor's code.
Imports System.IO
Imports System.Text

Namespace MapPoint
    Public Enum GeoPaneState
        geoPaneNone = 0
        geoPaneLegend = 1
        geoPaneRoutePlanner = 2
        geoPaneNearbyPlaces = 3
    End Enum
    Public Enum GeoPaperSize
        geoPaperA4 = 9
    End Enum
    Public Enum GeoPrintArea
        geoPrintMapArea = 6
    End Enum
    Public Enum GeoPrintQuality
        geoPrintQualityNormal = 2
    End Enum
    Public Enum GeoPrintOrientation
        geoPrintPortrait = 1
    End Enum
    Public Enum GeoCountry
        geoCountrySpain = 1
    End Enum
    Public Enum GeoDelimiter
        geoDelimiterTab = 1
    End Enum
    Public Enum GeoMapRegion
        geoMapEurope = 1
    End Enum
    Public Enum GeoDataMapType
        geoDataMapTypeShadedArea = 1
        geoDataMapTypeShadedCircle = 2
        geoDataMapTypeSizedCircle = 3
        geoDataMapTypePie = 4
    End Enum
    Public Enum GeoShowDataBy
        geoShowByRegion1 = 1
        geoShowByRegion2 = 2
        geoShowByZipCode = 3
        geoShowByLatLong = 4
    End Enum

    Public Class PageSetup
        Public Property PaperSize As GeoPaperSize
    End Class

    Public Class Symbol
        Public Property ID As Integer
        Public Property Name As String
    End Class

    Public Class Symbols
        Inherits List(Of Symbol)
        ' Custom symbols get ids from 256 on, one per image file.
        Public Overloads Function Add(ByVal fileName As String) As Symbol
            Dim sym As New Symbol With {.ID = 256 + Count, .Name = fileName}
            MyBase.Add(sym)
            Return sym
        End Function
    End Class

    Public Class Field
        Public Property Name As String
    End Class

    Public Class DataMap
        Public Property DataMapType As GeoDataMapType
        Public Property DataField As String
        Public Property ShowDataBy As GeoShowDataBy
        Public Property DataRangeCount As Integer
        Public Property DivideByField As String = ""
        Public Property LegendTitle As String = ""

        Public Overrides Function ToString() As String
            Return String.Join(vbTab, DataMapType, DataField, ShowDataBy, DataRangeCount, DivideByField, LegendTitle)
        End Function

        Friend Shared Function Parse(ByVal line As String) As DataMap
            Dim p() As String = line.Split(ControlChars.Tab)
            Return New DataMap With {.DataMapType = [Enum].Parse(GetType(GeoDataMapType), p(0)), .DataField = p(1),
                .ShowDataBy = [Enum].Parse(GetType(GeoShowDataBy), p(2)), .DataRangeCount = CInt(p(3)), .DivideByField = p(4), .LegendTitle = p(5)}
        End Function
    End Class

    ' A data layer: the columns and rows of the imported file, its symbol and how it is shown.
    Public Class DataSet
        Private ReadOnly owner As DataSets
        Public Property Name As String = ""
        Public Property Symbol As Integer
        Public Property Columns As String() = {}
        Public ReadOnly Property Rows As New List(Of String())
        Public Property DataMap As DataMap

        Friend Sub New(ByVal owner As DataSets)
            Me.owner = owner
        End Sub

        Public ReadOnly Property RecordCount As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields(ByVal index As Object) As Field
            Get
                If TypeOf index Is String Then
                    Dim pos As Integer = Array.FindIndex(Columns, Function(c) String.Equals(c, index, StringComparison.OrdinalIgnoreCase))
                    If pos < 0 Then Throw New ArgumentException("Campo inexistente: " & index)
                    Return New Field With {.Name = Columns(pos)}
                End If
                Return New Field With {.Name = Columns(CInt(index) - 1)}
            End Get
        End Property

        Public Function DisplayDataMap(ByVal DataMapType As GeoDataMapType, ByVal DataField As Field, Optional ByVal ShowDataBy As GeoShowDataBy = GeoShowDataBy.geoShowByLatLong,
                                       Optional ByVal DataRangeCount As Integer = 5, Optional ByVal DivideByField As Field = Nothing) As DataMap
            DataMap = New DataMap With {.DataMapType = DataMapType, .DataField = DataField.Name, .ShowDataBy = ShowDataBy, .DataRangeCount = DataRangeCount,
                                        .DivideByField = If(DivideByField Is Nothing, "", DivideByField.Name)}
            owner.Changed()
            Return DataMap
        End Function

        Public Sub Delete()
            owner.Remove(Me)
        End Sub

        Public Overrides Function ToString() As String
            Dim text As String = Name & ": " & RecordCount & " filas, símbolo " & Symbol
            If DataMap IsNot Nothing Then text &= ", " & DataMap.ToString().Replace(vbTab, " | ")
            Return text
        End Function
    End Class

    Public Class DataSets
        Inherits List(Of DataSet)
        Friend ReadOnly Map As Map

        Friend Sub New(ByVal map As Map)
            Me.Map = map
        End Sub

        Friend Sub Changed()
            Map.Changed()
        End Sub

        Public Overloads Sub Remove(ByVal layer As DataSet)
            MyBase.Remove(layer)
            Changed()
        End Sub

        ' Reads a delimited file: a header line, then one line a record; quoted fields lose their quotes.
        Public Function ImportData(ByVal DataSourceMoniker As String, Optional ByVal ArrayOfFields As Object = Nothing, Optional ByVal Country As GeoCountry = GeoCountry.geoCountrySpain,
                                   Optional ByVal Delimiter As GeoDelimiter = GeoDelimiter.geoDelimiterTab) As DataSet
            ' ArrayOfFields, Country and Delimiter are ignored in this stub: every file is split
            ' on tabs and no record is matched to a place on the map, whereas MapPoint uses these
            ' arguments to read the file and to match its records.
            Dim lines As New List(Of String())
            For Each line As String In File.ReadAllText(DataSourceMoniker).Split({ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
                lines.Add(SplitRecord(line))
            Next
            Dim layer As New DataSet(Me) With {.Name = Path.GetFileNameWithoutExtension(DataSourceMoniker), .Columns = lines(0)}
            layer.Rows.AddRange(lines.Skip(1))
            Add(layer)
            Changed()
            Return layer
        End Function

        Friend Shared Function SplitRecord(ByVal line As String) As String()
            Return line.TrimEnd(ControlChars.Tab).Split(ControlChars.Tab).Select(Function(f) f.Trim(""""c)).ToArray()
        End Function
    End Class

    Public Class Map
        Private ReadOnly control As Control
        Public Property FullName As String
        Public Property Saved As Boolean = True
        Public Property LastPrintOut As String
        Public ReadOnly Property PageSetup As New PageSetup
        Public ReadOnly Property Symbols As New Symbols
        Public ReadOnly Property DataSets As DataSets

        Friend Sub New(ByVal control As Control, ByVal fullName As String)
            Me.control = control
            Me.FullName = fullName
            DataSets = New DataSets(Me)
        End Sub

        Friend Sub Changed()
            Saved = False
            control.Invalidate()
        End Sub

        Public Sub PrintOut(ByVal OutputFileName As String, ByVal Title As String, ByVal Copies As Integer, ByVal PrintArea As GeoPrintArea, ByVal PrintQuality As GeoPrintQuality,
                            ByVal PrintOrientation As GeoPrintOrientation, ByVal Collate As Boolean, ByVal IncludeLegend As Boolean)
            ' Nothing is printed in this stub: Title, Copies and Collate are ignored and
            ' OutputFileName is never written, while MapPoint sends the map to the printer or to
            ' that file; only a text summary of some settings is kept in LastPrintOut.
            LastPrintOut = String.Format("{0}, área {1}, calidad {2}, orientación {3}, copias {4}, leyenda {5}", PageSetup.PaperSize, PrintArea, PrintQuality, PrintOrientation, Copies, IncludeLegend)
            control.Invalidate()
        End Sub

        ' Puts the map on the clipboard as its text.
        Public Sub CopyMap()
            System.Windows.Forms.Clipboard.SetText(String.Join(Environment.NewLine, DataSets))
        End Sub

        ' The .ptm file: the symbols, then each layer (name and symbol, display, columns, rows) closed by END.
        Friend Sub Save(ByVal fileName As String)
            ' The file is written here as plain tab-delimited text, not in MapPoint's own map
            ' format, so only this stub's Load reads it back.
            Dim text As New StringBuilder()
            For Each sym As Symbol In Symbols
                text.AppendLine("SYMBOL" & vbTab & sym.ID & vbTab & sym.Name)
            Next
            For Each layer As DataSet In DataSets
                text.AppendLine("LAYER" & vbTab & layer.Name & vbTab & layer.Symbol)
                text.AppendLine(If(layer.DataMap Is Nothing, "", layer.DataMap.ToString()))
                text.AppendLine(String.Join(vbTab, layer.Columns))
                For Each row As String() In layer.Rows
                    text.AppendLine(String.Join(vbTab, row))
                Next
                text.AppendLine("END")
            Next
            File.WriteAllText(fileName, text.ToString())
            FullName = fileName
            Saved = True
        End Sub

        Friend Shared Function Load(ByVal control As Control, ByVal fileName As String) As Map
            Dim map As New Map(control, fileName)
            Dim lines() As String = File.ReadAllLines(fileName)
            Dim i As Integer = 0
            While i < lines.Length
                Dim head() As String = lines(i).Split(ControlChars.Tab)
                If head(0) = "SYMBOL" Then
                    map.Symbols.Add(New Symbol With {.ID = CInt(head(1)), .Name = head(2)})
                    i += 1
                    Continue While
                End If
                Dim layer As New DataSet(map.DataSets) With {.Name = head(1), .Symbol = CInt(head(2)), .Columns = lines(i + 2).Split(ControlChars.Tab)}
                If lines(i + 1) <> "" Then layer.DataMap = DataMap.Parse(lines(i + 1))
                i += 3
                While lines(i) <> "END"
                    layer.Rows.Add(lines(i).Split(ControlChars.Tab))
                    i += 1
                End While
                map.DataSets.Add(layer)
                i += 1
            End While
            Return map
        End Function
    End Class
End Namespace
