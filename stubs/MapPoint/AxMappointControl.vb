' Stand-in for the MapPoint ActiveX map control (AxMapPoint.AxMappointControl). The map program and its renderer
' are not rebuilt: this Control keeps the active map, its data layers, the pane and the last print, and paints
' them as plain lines of text. Not the vendor's code.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports MapPoint

Namespace AxMapPoint
    Public Class AxMappointControl
        Inherits Control
        Implements ISupportInitialize
        Private _paneState As GeoPaneState
        Public Property OcxState As AxHost.State
        Public ReadOnly Property ActiveMap As Map

        Public Property PaneState As GeoPaneState
            Get
                Return _paneState
            End Get
            Set(ByVal value As GeoPaneState)
                _paneState = value
                Invalidate()
            End Set
        End Property

        Public Function NewMap(ByVal region As GeoMapRegion) As Map
            Return Activar(New Map(Me, region.ToString()))
        End Function

        Public Function OpenMap(ByVal fileName As String) As Map
            Return Activar(Map.Load(Me, fileName))
        End Function

        Public Sub SaveMapAs(ByVal fileName As String)
            ActiveMap.Save(fileName)
            Invalidate()
        End Sub

        Public Sub CloseMap()
            _ActiveMap = Nothing
            Invalidate()
        End Sub

        Private Function Activar(ByVal map As Map) As Map
            _ActiveMap = map
            Invalidate()
            Return map
        End Function

        ' The lines the control shows: the map's file, each layer, the pane and the last print.
        Public Function Describe() As List(Of String)
            Dim lines As New List(Of String)
            If ActiveMap Is Nothing Then
                lines.Add("(sin mapa)")
                Return lines
            End If
            lines.Add("Mapa: " & ActiveMap.FullName)
            For Each layer As DataSet In ActiveMap.DataSets
                lines.Add(layer.ToString())
            Next
            lines.Add("Panel: " & PaneState.ToString())
            If ActiveMap.LastPrintOut IsNot Nothing Then lines.Add("Impreso: " & ActiveMap.LastPrintOut)
            Return lines
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.Clear(Color.White)
            TextRenderer.DrawText(e.Graphics, String.Join(Environment.NewLine, Describe()), Font, ClientRectangle, Color.Black, TextFormatFlags.WordBreak)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
