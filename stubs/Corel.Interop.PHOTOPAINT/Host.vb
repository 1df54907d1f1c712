' Stand-in for the host image editor's interop assembly, which can't be had here. It is not a
' rebuild of the host: it keeps each document's geometry in pixels and no pixel data, and has only
' the members that the panel calls, besides the little that a host needs to open a document. No
' pixels, no file loading, no events.

Public Enum cdrUnit
    cdrInch
    cdrCentimeter
    cdrPixel
    cdrMillimeter
End Enum

Public Enum cdrFlipAxes
    cdrFlipHorizontal
    cdrFlipVertical
    cdrFlipBoth
End Enum

''' <summary>
''' The host program. Open a document by setting ActiveDocument.
''' </summary>
Public Class Application

    Public Property ActiveDocument As Document
    Public Property LanguagePath As String = ""
    Public ReadOnly Property ActiveWindow As New Window()

    ''' <summary>
    ''' The script object, which the panel calls late-bound to select tools.
    ''' </summary>
    Public ReadOnly Property CorelScript As Object = New ScriptObject()

    Public ReadOnly Property Application As Application
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The active document's active layer, Nothing when there is none.
    ''' </summary>
    Public ReadOnly Property ActiveLayer As Layer
        Get
            If ActiveDocument Is Nothing Then
                Return Nothing
            End If
            Return ActiveDocument.ActiveLayer
        End Get
    End Property

End Class

Public Class ScriptObject

    Private activeToolID As Integer

    Public Sub SetActiveTool(ByVal toolID As Integer)
        activeToolID = toolID
    End Sub

End Class

Public Class Window

    ''' <summary>
    ''' Zoom in percent.
    ''' </summary>
    Public Property Zoom As Double = 100

End Class

Public Class Rulers

    Public Property HUnits As cdrUnit

End Class

''' <summary>
''' A canvas of SizeWidth x SizeHeight pixels with the origin at its top left, a background that
''' covers it and the layers above it.
''' </summary>
Public Class Document

    Public Sub New(ByVal sizeWidth As Integer, ByVal sizeHeight As Integer, ByVal dpi As Integer)
        Me.SizeWidth = sizeWidth
        Me.SizeHeight = sizeHeight
        DpiX = dpi
        DpiY = dpi
        Mask = New Mask(Me)
        Layers = New Layers(Me)
        Background = New Background(Me)
        ActiveLayer = Background
    End Sub

    Public Property SizeWidth As Integer
    Public Property SizeHeight As Integer
    Public Property DpiX As Integer
    Public Property DpiY As Integer
    Public Property FileName As String = ""
    Public ReadOnly Property Rulers As New Rulers()
    Public ReadOnly Property Mask As Mask
    Public ReadOnly Property Layers As Layers
    Public ReadOnly Property Background As Background

    Friend Property ActiveLayer As Layer

    ''' <summary>
    ''' The rectangle that Background.Copy took last, which Layers.Paste gives to the new layer.
    ''' </summary>
    Friend Copied As (PositionX As Integer, PositionY As Integer, SizeWidth As Integer, SizeHeight As Integer)

    ''' <summary>
    ''' The canvas becomes the mask's size, and the mask's top left corner its origin.
    ''' </summary>
    Public Sub CropToMask()
        SetCanvas(Mask.SizeWidth, Mask.SizeHeight, -Mask.PositionX, -Mask.PositionY)
    End Sub

    ''' <summary>
    ''' The canvas becomes width x height and every layer moves by (offsetX, -offsetY).
    ''' </summary>
    Public Sub PaperSize(ByVal width As Integer, ByVal height As Integer, ByVal offsetX As Integer, ByVal offsetY As Integer)
        SetCanvas(width, height, offsetX, -offsetY)
    End Sub

    Private Sub SetCanvas(ByVal width As Integer, ByVal height As Integer, ByVal moveX As Integer, ByVal moveY As Integer)
        SizeWidth = width
        SizeHeight = height
        Background.SizeWidth = width
        Background.SizeHeight = height
        Call New LayerRange(Layers, Layers.Items).Move(moveX, moveY)
    End Sub

End Class

''' <summary>
''' A rectangle on the canvas, empty once deleted.
''' </summary>
Public Class Mask

    Private ReadOnly document As Document

    Friend Sub New(ByVal document As Document)
        Me.document = document
    End Sub

    Public Property PositionX As Integer
    Public Property PositionY As Integer
    Public Property SizeWidth As Integer
    Public Property SizeHeight As Integer
    Public Property Overlay As Boolean

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return SizeWidth <= 0 OrElse SizeHeight <= 0
        End Get
    End Property

    Public Sub SelectAll()
        SetBounds(0, 0, document.SizeWidth, document.SizeHeight)
    End Sub

    Public Sub Delete()
        SetBounds(0, 0, 0, 0)
    End Sub

    Public Sub SetSize(ByVal sizeWidth As Integer, ByVal sizeHeight As Integer)
        Me.SizeWidth = sizeWidth
        Me.SizeHeight = sizeHeight
    End Sub

    Friend Sub SetBounds(ByVal positionX As Integer, ByVal positionY As Integer, ByVal sizeWidth As Integer, ByVal sizeHeight As Integer)
        Me.PositionX = positionX
        Me.PositionY = positionY
        SetSize(sizeWidth, sizeHeight)
    End Sub

End Class

Public Class Layer

    Protected ReadOnly Document As Document

    Friend Sub New(ByVal document As Document, ByVal positionX As Integer, ByVal positionY As Integer, ByVal sizeWidth As Integer, ByVal sizeHeight As Integer)
        Me.Document = document
        Me.PositionX = positionX
        Me.PositionY = positionY
        Me.SizeWidth = sizeWidth
        Me.SizeHeight = sizeHeight
    End Sub

    Public Property Name As String = ""
    Public Property URLAddress As String = ""
    Public Property URLComment As String = ""
    Public Property PositionX As Integer
    Public Property PositionY As Integer
    Public Property SizeWidth As Integer
    Public Property SizeHeight As Integer

    ''' <summary>
    ''' Makes this the active layer, and the layer selection again.
    ''' </summary>
    Public Sub Activate()
        Document.ActiveLayer = Me
        Document.Layers.Created = Nothing
    End Sub

    Public Sub Delete()
        Document.Layers.Remove({Me})
    End Sub

    ''' <summary>
    ''' The mask becomes this layer's bounds.
    ''' </summary>
    Public Sub CreateMask()
        Document.Mask.SetBounds(PositionX, PositionY, SizeWidth, SizeHeight)
    End Sub

    ''' <summary>
    ''' No pixels are kept, so a flip leaves the layer's bounds as they are.
    ''' </summary>
    Public Sub Flip(ByVal axes As cdrFlipAxes)
    End Sub

End Class

''' <summary>
''' The layer under all others, which always covers the canvas.
''' </summary>
Public Class Background
    Inherits Layer

    Friend Sub New(ByVal document As Document)
        MyBase.New(document, 0, 0, document.SizeWidth, document.SizeHeight)
        Name = "Background"
    End Sub

    ''' <summary>
    ''' Copies the mask's rectangle, or the whole canvas when the mask is empty.
    ''' </summary>
    Public Sub Copy()
        Dim mask = Document.Mask
        If mask.IsEmpty Then
            Document.Copied = (0, 0, Document.SizeWidth, Document.SizeHeight)
        Else
            Document.Copied = (mask.PositionX, mask.PositionY, mask.SizeWidth, mask.SizeHeight)
        End If
    End Sub

    ''' <summary>
    ''' Adds a layer with the canvas's bounds and makes it the active one.
    ''' </summary>
    Public Sub ConvertToLayer()
        Document.Layers.Add(New Layer(Document, 0, 0, Document.SizeWidth, Document.SizeHeight))
    End Sub

End Class

''' <summary>
''' The layers above the background, counted from 1 in the order they were added.
''' </summary>
Public Class Layers

    Private ReadOnly document As Document
    Friend ReadOnly Items As New List(Of Layer)

    ''' <summary>
    ''' The range that CreateSelection made, until another layer is activated.
    ''' </summary>
    Friend Created As LayerRange

    Friend Sub New(ByVal document As Document)
        Me.document = document
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As Layer
        Get
            Return Items(index - 1)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal name As String) As Layer
        Get
            Return Items.First(Function(layer) layer.Name = name)
        End Get
    End Property

    ''' <summary>
    ''' The active layer, or the range that CreateSelection made.
    ''' </summary>
    Public ReadOnly Property Selection As LayerRange
        Get
            Return If(Created, New LayerRange(Me, {document.ActiveLayer}))
        End Get
    End Property

    ''' <summary>
    ''' Adds a layer with the rectangle copied last and makes it the active one.
    ''' </summary>
    Public Sub Paste()
        Dim copied = document.Copied
        Add(New Layer(document, copied.PositionX, copied.PositionY, copied.SizeWidth, copied.SizeHeight))
    End Sub

    ''' <summary>
    ''' Merges every layer into the background.
    ''' </summary>
    Public Sub Merge()
        Remove(Items.ToList())
    End Sub

    Public Function AllExcluding(ByVal name As String) As LayerRange
        Return New LayerRange(Me, Items.Where(Function(layer) layer.Name <> name))
    End Function

    Friend Sub Add(ByVal layer As Layer)
        Items.Add(layer)
        layer.Activate()
    End Sub

    ''' <summary>
    ''' Takes the layers out, deleted or merged into the background; no layer is active afterwards.
    ''' </summary>
    Friend Sub Remove(ByVal removed As IEnumerable(Of Layer))
        For Each layer In removed
            Items.Remove(layer)
        Next
        document.ActiveLayer = Nothing
        Created = Nothing
    End Sub

End Class

''' <summary>
''' Layers handled as one: moved together, stretched and merged.
''' </summary>
Public Class LayerRange

    Private ReadOnly layers As Layers
    Private ReadOnly items As List(Of Layer)

    Friend Sub New(ByVal layers As Layers, ByVal items As IEnumerable(Of Layer))
        Me.layers = layers
        Me.items = items.ToList()
    End Sub

    Public Property PositionX As Integer
        Get
            Return items.Min(Function(layer) layer.PositionX)
        End Get
        Set(ByVal value As Integer)
            Move(value - PositionX, 0)
        End Set
    End Property

    Public Property PositionY As Integer
        Get
            Return items.Min(Function(layer) layer.PositionY)
        End Get
        Set(ByVal value As Integer)
            Move(0, value - PositionY)
        End Set
    End Property

    Friend Sub Move(ByVal moveX As Integer, ByVal moveY As Integer)
        For Each layer In items
            layer.PositionX += moveX
            layer.PositionY += moveY
        Next
    End Sub

    ''' <summary>
    ''' Scales each layer's size. The host holds the point (x, y) still; this stand-in leaves the
    ''' positions alone, since the panel places each stretched layer itself afterwards.
    ''' </summary>
    Public Sub Stretch(ByVal x As Double, ByVal y As Double, ByVal scaleX As Double, ByVal scaleY As Double)
        For Each layer In items
            layer.SizeWidth = CInt(layer.SizeWidth * scaleX)
            layer.SizeHeight = CInt(layer.SizeHeight * scaleY)
        Next
    End Sub

    Public Sub CreateSelection()
        layers.Created = Me
    End Sub

    ''' <summary>
    ''' Merges the layers of the range into the background.
    ''' </summary>
    Public Sub Merge()
        layers.Remove(items)
    End Sub

End Class
