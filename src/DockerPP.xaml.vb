' Implements a PHOTO-PAINT docker with three panels: one resizes the active image by changing its
' resolution, one crops it to a centred mask of a typed size, and one enlarges its canvas with a
' mirrored or stretched edge margin. The constructor loads localized strings into the
' Prep_and_Stretch lists, and the UI code reads them by position. Docker_stage_MouseEnter and each
' panel button call updateCurrentImage, which reads the document into the shared size fields. The
' On and Off helpers then enable one panel's controls. A margin is recorded on the document
' through layer URL tags, which updateCurrentImage and ClearStretch read back.
Imports Corel.Interop.PHOTOPAINT
Imports System.Xml
Imports System.Windows
Imports System.Windows.Media



''' <summary>
''' A WPF user control hosted as a docker. Most numbers are kept as TextBox text and read back from
''' it, not held in numeric fields. Other handlers then do arithmetic on that text, for example
''' updateCurrentImage subtracting from imageSizeX.Text. Changing how a box formats or cuts its text
''' therefore changes later results.
''' </summary>
Public Class DockerPP


#Region "V1_DOCKER_CODE_2016"

    ''' <summary>
    ''' The automation root is assigned once in the constructor from the object the host passes in.
    ''' Handlers reach the image through CorelPP.ActiveDocument, which is Nothing when no image is
    ''' open. That is why the panel buttons and MouseEnter test it before doing anything.
    ''' </summary>
    Public WithEvents CorelPP As Corel.Interop.PHOTOPAINT.Application

    Public Property ShowAlways As Boolean


    Public oldDrawingOriginX As Double
    Public oldDrawingOriginY As Double
    ''' <summary>
    ''' The ruler unit (a cdrUnit value) last stored by setUnitsAndResolution. The crop and bleed
    ''' code passes it to toPixels and fromPixels to convert box text.
    ''' </summary>
    Public currentUnit As Integer
    ''' <summary>
    ''' Pixel size of the image without any margin. updateCurrentImage subtracts the margin from the
    ''' shown size before converting back, so a 3300 px wide canvas with a 150 px margin gives 3000.
    ''' </summary>
    Public imageHeight As Integer
    Public imageWidth As Integer
    ''' <summary>
    ''' Document resolution copied by updateCurrentImage, used to turn mask sizes into units for the
    ''' crop boxes.
    ''' </summary>
    Public documentResolutionX As Integer
    Public documentResolutionY As Integer
    ''' <summary>
    ''' Tool ID last sent through SetActiveTool. Each switch compares against it, so the application
    ''' is only called when the tool actually changes.
    ''' </summary>
    Public currentSetTool As Integer
    ''' <summary>
    ''' True from ajustCropButton_Click until the pointer next enters the docker, while the user
    ''' reshapes the mask in the document with tool 34509.
    ''' </summary>
    Public ajustSizeInProgress As Boolean
    ''' <summary>
    ''' Set by updateCurrentImage when the active document has a layer carrying the margin tag in
    ''' its URLAddress.
    ''' </summary>
    Public StertchOn As Boolean
    ''' <summary>
    ''' Selected margin style, "MirrorOption" or "BleedOption". applyBleed treats any value other
    ''' than "MirrorOption" as the bleed style.
    ''' </summary>
    Public StertchTypeOn As String
    Public CurrentUILang As String

    ''' <summary>
    ''' Crop size in pixels, computed by cropPreview from the crop boxes and passed to Mask.SetSize.
    ''' </summary>
    Public CropSizeWidth As Double = 0.0
    Public CropSizeHeight As Double = 0.0


    ''' <summary>
    ''' Active panel: "Resize", "Crop" or "Stretch", the last being the bleed panel. The constructor
    ''' and MouseEnter use it to decide which controls to re-enable.
    ''' </summary>
    Public currentTab As String = "Stretch"
    ''' <summary>
    ''' FileName of the document the panel inputs were last filled from. updateCurrentImage refills
    ''' the inputs only when the active document's FileName differs, so values the user typed
    ''' survive repeated mouse entries.
    ''' </summary>
    Public currentActiveDocument As String = ""

    ''' <summary>
    ''' Full path of the string file, built by initUILang from the application's language path.
    ''' </summary>
    Dim pathToLanguageFolder As String = ""
    ''' <summary>
    ''' Localized label of the current unit, appended after the limits in error tooltips.
    ''' </summary>
    Public currentUnitCode As String = ""

    ''' <summary>
    ''' Allowed margin depth in current ruler units, refreshed by updateCurrentImage. The minimum is
    ''' DpiX / 2 pixels and the maximum is half of the shorter image side.
    ''' </summary>
    Public minBleedDepth As Double = 0.0
    Public maxBleedDepth As Double = 0.0

    ''' <summary>
    ''' Resize limits held as text, cut to six characters, so they can go straight into tooltips and
    ''' still be parsed with CDbl.
    ''' </summary>
    Public resizeWidthMax As String = ""
    Public resizeWidthMin As String = ""
    Public resizeHeightMax As String = ""
    Public resizeHeightMin As String = ""

    ''' <summary>
    ''' Brushes restored by the LostFocus handlers. The constructor sets both to the same #FFDDDDDD
    ''' brush object.
    ''' </summary>
    Public originalBackgroundColor As Brush
    Public originalBackgroundButtonColor As SolidColorBrush = New SolidColorBrush()

    ''' <summary>
    ''' Localized strings filled by initUILang in file order. All code addresses them by position,
    ''' so each category in StringData.xml must keep its order and count. A shorter list makes the
    ''' indexing throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Prep_and_Stretch_title As New List(Of String)
    Public Prep_and_Stretch_label As New List(Of String)
    Public Prep_and_Stretch_Tooltip As New List(Of String)
    Public Prep_and_Stretch_button As New List(Of String)
    Public Prep_and_Stretch_Objects As New List(Of String)
    Public Prep_and_Stretch_units As New List(Of String)
    Public Prep_and_Stretch_Docker_UI As New List(Of String)

    ''' <summary>
    ''' Builds the docker for the application object passed as paint. initUILang must run before any
    ''' caption is set, because every label, tooltip and button text comes from the string lists.
    ''' Then all panels are switched off, and only afterwards does the presence of a document decide
    ''' what to enable.
    ''' </summary>
    Public Sub New(ByVal paint As Object)

        ' Cette section a été laissée vide par le Concepteur de fenêtres.

        ' Ajoutez tout code d'initialisation après l'appel InitializeComponent().
        InitializeComponent()


        ' paint is typed Object, so the conversion to the interop Application type happens at run
        ' time here.
        Me.CorelPP = paint
        ' #FFDDDDDD is the neutral background that the LostFocus handlers put back.
        originalBackgroundButtonColor = New SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString("#FFDDDDDD"), System.Windows.Media.Color))
        originalBackgroundColor = originalBackgroundButtonColor
        initUILang()


        ' A resize caption longer than 32 characters gets font size 11.5 so it fits its button.
        ' Shorter captions keep the XAML size.
        If Prep_and_Stretch_title(1).Length > 32 Then
            enableReSize.FontSize = 11.5
        End If
        CurrentImageLabel.Content = Prep_and_Stretch_title(0)
        enableReSize.Content = Prep_and_Stretch_title(1)
        enableCrop.Content = Prep_and_Stretch_title(2)
        enableBleedLabel.Content = Prep_and_Stretch_title(3)

        ' Bleed size label: 13 or more characters gets size 10 and exactly 12 gets size 11, with
        ' the unit label shrunk to match. Shorter labels keep the XAML size.
        If Prep_and_Stretch_label(2).Length > 12 Then
            BleedSizeLabel.FontSize = 10

            bleedUnitType.FontSize = 10
        ElseIf Prep_and_Stretch_label(2).Length > 11 Then
            BleedSizeLabel.FontSize = 11
            bleedUnitType.FontSize = 11
        End If

        ' Label index 0 is the width caption, 1 the height caption and 2 the bleed caption. All
        ' three panels share the width and height captions.
        WidthLabel.Content = Prep_and_Stretch_label(0)
        CropWidthLabel.Content = Prep_and_Stretch_label(0)
        ResizeWidthLabel.Content = Prep_and_Stretch_label(0)
        HeightLabel.Content = Prep_and_Stretch_label(1)
        CropHeightLabel.Content = Prep_and_Stretch_label(1)
        ResizeHeightLabel.Content = Prep_and_Stretch_label(1)
        BleedSizeLabel.Content = Prep_and_Stretch_label(2)

        ' Tooltip indices as used throughout: 5 width, 6 height, 8 new resolution, 16 bleed depth.
        ' Indices 20 and 21 are the prefixes placed before the minimum and the maximum in error
        ' tooltips.
        ResizeIconResolution.ToolTip = Prep_and_Stretch_Tooltip(0)
        IconResolution.ToolTip = Prep_and_Stretch_Tooltip(0)
        IconStretchDepth.ToolTip = Prep_and_Stretch_Tooltip(1)
        ReSizeButton.ToolTip = Prep_and_Stretch_Tooltip(2)
        CropButton.ToolTip = Prep_and_Stretch_Tooltip(3)
        BleedButton.ToolTip = Prep_and_Stretch_Tooltip(4)

        imageReSizeX.ToolTip = Prep_and_Stretch_Tooltip(5)
        newImageSizeX.ToolTip = Prep_and_Stretch_Tooltip(5)

        newImageSizeY.ToolTip = Prep_and_Stretch_Tooltip(6)
        imageReSizeY.ToolTip = Prep_and_Stretch_Tooltip(6)


        imageResolution.ToolTip = Prep_and_Stretch_Tooltip(7)
        newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)

        clearlImageReSize.ToolTip = Prep_and_Stretch_Tooltip(9)
        imageReSizeButton.ToolTip = Prep_and_Stretch_Tooltip(10)


        ajustCropButton.ToolTip = Prep_and_Stretch_Tooltip(11)
        clearlCropImage.ToolTip = Prep_and_Stretch_Tooltip(12)
        cropImageButton.ToolTip = Prep_and_Stretch_Tooltip(13)

        StretchTypeMirror.ToolTip = Prep_and_Stretch_Tooltip(14)
        StretchTypeBleed.ToolTip = Prep_and_Stretch_Tooltip(15)

        bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16)
        clearlBleedButton.ToolTip = Prep_and_Stretch_Tooltip(17)
        applyBleedButton.ToolTip = Prep_and_Stretch_Tooltip(18)

        ' Resize button width by caption length: 15 or more characters gives 110, 14 gives 100, 12
        ' or 13 gives 90, 10 or 11 gives 80, shorter keeps the XAML width. The crop and apply
        ' buttons below use the same steps without the 110 tier.
        If Prep_and_Stretch_button(0).Length > 14 Then
            imageReSizeButton.Width = 110
        ElseIf Prep_and_Stretch_button(0).Length > 13 Then
            imageReSizeButton.Width = 100
        ElseIf Prep_and_Stretch_button(0).Length > 11 Then
            imageReSizeButton.Width = 90
        ElseIf Prep_and_Stretch_button(0).Length > 9 Then
            imageReSizeButton.Width = 80
        End If

        If Prep_and_Stretch_button(1).Length > 13 Then
            cropImageButton.Width = 100
        ElseIf Prep_and_Stretch_button(1).Length > 11 Then
            cropImageButton.Width = 90
        ElseIf Prep_and_Stretch_button(1).Length > 9 Then
            cropImageButton.Width = 80
        End If

        If Prep_and_Stretch_button(2).Length > 13 Then
            applyBleedButton.Width = 100
        ElseIf Prep_and_Stretch_button(2).Length > 11 Then
            applyBleedButton.Width = 90
        ElseIf Prep_and_Stretch_button(2).Length > 9 Then
            applyBleedButton.Width = 80
        End If
        imageReSizeButton.Content = Prep_and_Stretch_button(0)
        cropImageButton.Content = Prep_and_Stretch_button(1)
        applyBleedButton.Content = Prep_and_Stretch_button(2)


        ' currentSetTool is still 0 at this point, so this cropOff call also sends
        ' SetActiveTool(34501) to the application.
        cropOff()
        bleedOff()
        resizeOff()

        ' Records the tool just activated, so later comparisons skip a redundant switch.
        currentSetTool = 34501
        ajustSizeInProgress = False

        ' The selected style is shown by disabling its button, and mirror is the default choice.
        StretchTypeMirror.IsEnabled = False
        StertchTypeOn = "MirrorOption"



        StertchOn = False
        ' currentTab is set to Stretch here, so with a document open the constructor takes the
        ' Stretch branch and opens on the bleed controls.
        currentTab = "Stretch"
        ' Without an open document every panel and tab button stays disabled. MouseEnter
        ' re-evaluates this the next time the pointer enters the docker.
        If CorelPP.ActiveDocument IsNot Nothing Then


            ' Fills the size, resolution and margin fields and the depth limits before any panel
            ' is enabled, because the enable logic reads them.
            updateCurrentImage()

            If currentTab = "Resize" Then
                cropOff()
                bleedOff()
                resizeOn()
                ReSizeButton.IsEnabled = False
                CropButton.IsEnabled = True
                BleedButton.IsEnabled = True
            ElseIf currentTab = "Crop" Then

                cropOn()
                bleedOff()
                resizeOff()
                CropButton.IsEnabled = False
                ReSizeButton.IsEnabled = True
                BleedButton.IsEnabled = True
            ElseIf currentTab = "Stretch" Then
                cropOff()

                bleedOn()
                resizeOff()


                ' The active tab's own button is disabled to mark it as selected, and the other
                ' two stay clickable.
                BleedButton.IsEnabled = False
                ReSizeButton.IsEnabled = True
                CropButton.IsEnabled = True
                ' bleedOn enabled both style buttons, so the one matching StertchTypeOn is
                ' disabled again.
                If StertchTypeOn = "MirrorOption" Then
                    StretchTypeMirror.IsEnabled = False
                    StretchTypeBleed.IsEnabled = True
                Else

                    StretchTypeMirror.IsEnabled = True
                    StretchTypeBleed.IsEnabled = False
                End If


            End If

        Else
            cropOff()
            bleedOff()
            resizeOff()
            ReSizeButton.IsEnabled = False
            CropButton.IsEnabled = False
            BleedButton.IsEnabled = False
        End If

    End Sub

    ''' <summary>
    ''' Asks an OK/Cancel question built from Objects strings 2 and 3 around the docker name, and
    ''' returns True unless the answer is Cancel. Closing the box also yields Cancel in WinForms for
    ''' an OK/Cancel box. applyBleed and ClearStretch call it before merging layers.
    ''' </summary>
    Public Function MergeLayersOK()

        Dim dialogObject As Windows.Forms.DialogResult

        dialogObject = Windows.Forms.MessageBox.Show(Prep_and_Stretch_Objects(2) & " Prep and Stretch, " & Prep_and_Stretch_Objects(3), "Corel PHOTO-PAINT", Windows.Forms.MessageBoxButtons.OKCancel, Windows.Forms.MessageBoxIcon.Question)

        If dialogObject = Windows.Forms.DialogResult.Cancel Then


            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' Reads StringData.xml under the application's LanguagePath. The value attribute of each
    ''' string element is appended to the list named by the key attribute of its enclosing category.
    ''' Entries are added in file order, a repeated category appends again rather than replacing,
    ''' and unknown keys are skipped. XmlReader.Create throws when the file is missing, so the
    ''' constructor fails in that case. Always returns 0.
    ''' </summary>
    Public Function initUILang()

        pathToLanguageFolder = CorelPP.Application.LanguagePath + "\Components\PrepAndStretch\StringData.xml"


        Using reader As XmlReader = XmlReader.Create(pathToLanguageFolder)
            While reader.Read()

                ' Moves to the next category element. Past the last one, ReadToFollowing returns
                ' False, the key attribute reads as Nothing and no branch matches, so the loop
                ' ends when Read fails.
                reader.ReadToFollowing("category")
                If reader("key") = "Prep_and_Stretch_title" Then

                    ' ReadSubtree confines readerSub to this category, so strings from the next
                    ' category cannot enter this list. Closing it leaves the outer reader on the
                    ' category's end tag.
                    Dim readerSub = reader.ReadSubtree

                    While readerSub.Read

                        ' Each pass steps to the next string element. A position without a value
                        ' attribute adds nothing, so only string values are collected.
                        readerSub.ReadToDescendant("string")
                        If readerSub("value") IsNot Nothing Then
                            Prep_and_Stretch_title.Add(readerSub("value"))
                        End If

                    End While
                    readerSub.Close()
                ElseIf reader("key") = "Prep_and_Stretch_label" Then
                    Dim readerSub = reader.ReadSubtree

                    While readerSub.Read

                        readerSub.ReadToDescendant("string")
                        If readerSub("value") IsNot Nothing Then
                            Prep_and_Stretch_label.Add(readerSub("value"))
                        End If

                    End While
                    readerSub.Close()
                ElseIf reader("key") = "Prep_and_Stretch_Tooltip" Then
                    Dim readerSub = reader.ReadSubtree

                    While readerSub.Read

                        readerSub.ReadToDescendant("string")
                        If readerSub("value") IsNot Nothing Then
                            Prep_and_Stretch_Tooltip.Add(readerSub("value"))
                        End If

                    End While
                    readerSub.Close()

                ElseIf reader("key") = "Prep_and_Stretch_button" Then
                    Dim readerSub = reader.ReadSubtree

                    While readerSub.Read

                        readerSub.ReadToDescendant("string")
                        If readerSub("value") IsNot Nothing Then
                            Prep_and_Stretch_button.Add(readerSub("value"))
                        End If

                    End While
                    readerSub.Close()

                ElseIf reader("key") = "Prep_and_Stretch_Objects" Then
                    Dim readerSub = reader.ReadSubtree

                    While readerSub.Read

                        readerSub.ReadToDescendant("string")
                        If readerSub("value") IsNot Nothing Then
                            Prep_and_Stretch_Objects.Add(readerSub("value"))
                        End If

                    End While
                    readerSub.Close()

                ElseIf reader("key") = "Prep_and_Stretch_units" Then
                    Dim readerSub = reader.ReadSubtree

                    While readerSub.Read

                        readerSub.ReadToDescendant("string")
                        If readerSub("value") IsNot Nothing Then
                            Prep_and_Stretch_units.Add(readerSub("value"))
                        End If

                    End While
                    readerSub.Close()
                ElseIf reader("key") = "Prep_and_Stretch_Docker_UI" Then
                    Dim readerSub = reader.ReadSubtree

                    While readerSub.Read

                        readerSub.ReadToDescendant("string")
                        If readerSub("value") IsNot Nothing Then
                            Prep_and_Stretch_Docker_UI.Add(readerSub("value"))
                        End If

                    End While
                    readerSub.Close()

                End If



            End While

        End Using

        Return 0
    End Function

    ''' <summary>
    ''' Reads the active document into the docker: sizes and resolution in ruler units, whether a
    ''' margin layer exists, the pixel size without margin, and the depth limits. It then refreshes
    ''' the inputs of whichever panel grid is visible. Callers must make sure ActiveDocument is not
    ''' Nothing. Returns "done".
    ''' </summary>
    Public Function updateCurrentImage()


        ' Both axes use HUnits, with DpiX and DpiY applied separately. For example, 3000 × 2000 px
        ' at 300 dpi in inches shows 10 and 6.6666 after the six-character cut in the TextChanged
        ' handlers.
        imageSizeX.Text = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, CorelPP.ActiveDocument.SizeWidth, CorelPP.ActiveDocument.DpiX)
        imageSizeY.Text = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, CorelPP.ActiveDocument.SizeHeight, CorelPP.ActiveDocument.DpiY)
        ' Also stores the unit in currentUnit, which the conversions further down use.
        setUnitsAndResolution(CorelPP.ActiveDocument.Rulers.HUnits)

        imageResolution.Text = CorelPP.ActiveDocument.DpiX
        ' Resets the margin state. The loop below sets it again only if a tagged layer is found.
        StertchOn = False

        imageStretchValue.Text = 0

        If CorelPP.ActiveDocument.Layers.Count > 0 Then
            ' Looks for the layer whose URLAddress carries the margin tag. The Try only checks
            ' that the active layer's name can be read; if that throws, this layer's check is
            ' skipped.
            For i = 1 To CorelPP.ActiveDocument.Layers.Count
                Dim isError = False
                Dim layerName

                Try
                    layerName = CorelPP.ActiveLayer.Name.ToString()
                Catch ex As Exception
                    isError = True

                End Try


                If Not isError Then
                    ' The margin layer's URLComment holds its depth in pixels, written there by
                    ' applyBleed.
                    If (CorelPP.ActiveDocument.Layers.Item(i).URLAddress = "ThisIsTheStretch") Then
                        imageStretchValue.Text = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, CorelPP.ActiveDocument.Layers.Item(i).URLComment, CorelPP.ActiveDocument.DpiX)
                        bleedValue.Text = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, CorelPP.ActiveDocument.Layers.Item(i).URLComment, CorelPP.ActiveDocument.DpiX)
                        StertchOn = True
                        ' The canvas includes the margin on both sides, so twice the depth is
                        ' subtracted. An 11 in wide canvas with a 0.5 in margin shows 10. The text
                        ' is converted to Double implicitly for this arithmetic.
                        imageSizeX.Text = imageSizeX.Text - 2.0 * (imageStretchValue.Text)
                        imageSizeY.Text = imageSizeY.Text - 2.0 * (imageStretchValue.Text)
                        Exit For
                    End If

                End If


            Next
        End If


        ' Pixel size without margin, taken from the corrected box text. Crop centring and the
        ' bleed limits depend on these two values.
        imageWidth = toPixels(currentUnit, imageSizeX.Text, CorelPP.ActiveDocument.DpiX)
        imageHeight = toPixels(currentUnit, imageSizeY.Text, CorelPP.ActiveDocument.DpiY)
        documentResolutionX = CorelPP.ActiveDocument.DpiX
        documentResolutionY = CorelPP.ActiveDocument.DpiY
        ' The maximum depth is half the shorter side. For 3000 × 2000 px this is 1000 px, shown as
        ' 3.33 in at 300 dpi.
        If imageWidth < imageHeight Then
            maxBleedDepth = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, imageWidth / 2, CorelPP.ActiveDocument.DpiX)

        Else
            maxBleedDepth = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, imageHeight / 2, CorelPP.ActiveDocument.DpiX)

        End If
        ' The minimum depth is DpiX / 2 pixels, which is half an inch in any unit: 150 px at 300
        ' dpi, shown as 0.5 in or 12.7 mm.
        minBleedDepth = fromPixels(CorelPP.ActiveDocument.Rulers.HUnits, CorelPP.ActiveDocument.DpiX / 2, CorelPP.ActiveDocument.DpiX)

        ' Only the visible panel's inputs are refreshed. Comparing FileName with
        ' currentActiveDocument separates a first visit, the same document (inputs kept) and a
        ' different document (inputs refilled).
        If ResizeGrid.Visibility = Visibility.Visible Then

            ' Resize works on the whole image, so any existing mask is removed.
            If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                CorelPP.ActiveDocument.Mask.Delete()
            End If
            If currentActiveDocument = "" Then

                currentActiveDocument = CorelPP.ActiveDocument.FileName
                imageReSizeY.Text = imageSizeY.Text
                imageReSizeX.Text = imageSizeX.Text


                newImageResolution.Text = imageResolution.Text
            ElseIf currentActiveDocument = CorelPP.ActiveDocument.FileName Then
            Else
                ' A different document from last time: take over its current size and resolution
                ' as the starting values.
                currentActiveDocument = CorelPP.ActiveDocument.FileName
                imageReSizeY.Text = imageSizeY.Text
                imageReSizeX.Text = imageSizeX.Text
                newImageResolution.Text = imageResolution.Text

            End If

        ElseIf CropGrid.Visibility = Visibility.Visible Then
            ' Crop is offered only while both pixel dimensions are below 14250. Otherwise the crop
            ' controls are switched off.
            If (imageWidth < 14250 And imageHeight < 14250) Then
                If currentActiveDocument = "" Then


                    ' First document seen: start with empty crop boxes and no mask, so nothing is
                    ' proposed until sizes are typed.
                    currentActiveDocument = CorelPP.ActiveDocument.FileName
                    newImageSizeX.Text = ""
                    newImageSizeY.Text = ""

                    cropImageButton.IsEnabled = False
                    If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                        CorelPP.ActiveDocument.Mask.Delete()
                    End If

                ElseIf currentActiveDocument = CorelPP.ActiveDocument.FileName Then
                Else
                    ' On a switch to another document, any existing mask is kept and its size
                    ' shown as the crop proposal, with the crop button enabled.
                    currentActiveDocument = CorelPP.ActiveDocument.FileName
                    If Not CorelPP.ActiveDocument.Mask.IsEmpty Then

                        newImageSizeX.Text = fromPixels(currentUnit, CorelPP.ActiveDocument.Mask.SizeWidth, documentResolutionX)
                        newImageSizeY.Text = fromPixels(currentUnit, CorelPP.ActiveDocument.Mask.SizeHeight, documentResolutionY)
                        cropImageButton.IsEnabled = True

                    Else
                        newImageSizeX.Text = ""
                        newImageSizeY.Text = ""
                    End If

                End If

            Else

                cropOff()
            End If

        ElseIf BleedGrid.Visibility = Visibility.Visible Then
            If (imageWidth < 14250 And imageHeight < 14250) Then
                ' Bleed works on the whole image, so any mask is removed before the depth is
                ' proposed.
                If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                    CorelPP.ActiveDocument.Mask.Delete()
                End If
                If currentActiveDocument = "" Then


                    currentActiveDocument = CorelPP.ActiveDocument.FileName


                    ' If a margin is already present, its depth is proposed and apply is enabled
                    ' so it can be re-applied. Otherwise the box starts at 0 with apply disabled.
                    If StertchOn Then
                        bleedValue.Text = imageStretchValue.Text
                        applyBleedButton.IsEnabled = True

                    Else
                        bleedValue.Text = 0
                        applyBleedButton.IsEnabled = False

                    End If

                ElseIf currentActiveDocument = CorelPP.ActiveDocument.FileName Then
                Else

                    currentActiveDocument = CorelPP.ActiveDocument.FileName

                    If StertchOn Then
                        bleedValue.Text = imageStretchValue.Text
                        applyBleedButton.IsEnabled = True

                    Else
                        bleedValue.Text = 0
                        applyBleedButton.IsEnabled = False


                    End If

                End If

            Else
                bleedOff()
            End If
        End If
        Return "done"
    End Function

    ''' <summary>
    ''' Runs each time the pointer enters the docker and brings it in line with the application, so
    ''' changes made in PHOTO-PAINT since the last visit show up. Only inch, millimetre, centimetre
    ''' and pixel rulers are supported; any other unit disables every control. It also ends an
    ''' adjust-crop session started by ajustCropButton_Click.
    ''' </summary>
    Private Sub Docker_stage_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Docker_stage.MouseEnter
        If Not CorelPP.ActiveDocument Is Nothing Then


            Select Case CorelPP.ActiveDocument.Rulers.HUnits

                Case cdrUnit.cdrInch, cdrUnit.cdrMillimeter, cdrUnit.cdrCentimeter, cdrUnit.cdrPixel


                    ' Refresh first, because the branches below read the imageWidth and
                    ' imageHeight it computes.
                    updateCurrentImage()


                    If currentTab = "Resize" Then
                        cropOff()
                        bleedOff()
                        resizeOn()
                        ReSizeButton.IsEnabled = False
                        CropButton.IsEnabled = True
                        BleedButton.IsEnabled = True

                    ElseIf currentTab = "Crop" Then
                        ' Above 14250 px in either direction the crop tab stays selected, but all
                        ' of its controls are off.
                        If imageWidth > 14250 Or imageHeight > 14250 Then

                            cropOff()
                            bleedOff()
                            resizeOff()
                            CropButton.IsEnabled = False
                            ReSizeButton.IsEnabled = True
                            BleedButton.IsEnabled = True
                        Else
                            cropOn()
                            bleedOff()
                            resizeOff()
                            CropButton.IsEnabled = False
                            ReSizeButton.IsEnabled = True
                            BleedButton.IsEnabled = True
                        End If

                    ElseIf currentTab = "Stretch" Then
                        ' The same size limit applies to the bleed panel, which then shows no
                        ' active inputs.
                        If imageWidth > 14250 Or imageHeight > 14250 Then

                            cropOff()
                            bleedOff()
                            resizeOff()

                            BleedButton.IsEnabled = False
                            ReSizeButton.IsEnabled = True
                            CropButton.IsEnabled = True
                        Else
                            cropOff()
                            bleedOn()
                            resizeOff()

                            BleedButton.IsEnabled = False
                            ReSizeButton.IsEnabled = True
                            CropButton.IsEnabled = True
                            ' Re-disable the selected style button after bleedOn enabled both.
                            If StertchTypeOn = "MirrorOption" Then
                                StretchTypeMirror.IsEnabled = False
                                StretchTypeBleed.IsEnabled = True
                            Else

                                StretchTypeMirror.IsEnabled = True
                                StretchTypeBleed.IsEnabled = False
                            End If
                        End If


                    End If
                    ' The user came back after ajustCropButton_Click. The reshaped mask's size is
                    ' read into the crop boxes, which fires their TextChanged validation, and tool
                    ' 34501 is restored.
                    If ajustSizeInProgress Then
                        ajustSizeInProgress = False

                        ajustCropButton.IsEnabled = True
                        newImageSizeX.Text = fromPixels(currentUnit, CorelPP.ActiveDocument.Mask.SizeWidth, documentResolutionX)
                        newImageSizeY.Text = fromPixels(currentUnit, CorelPP.ActiveDocument.Mask.SizeHeight, documentResolutionY)


                        If currentSetTool <> 34501 Then
                            SetActiveTool(34501)
                            currentSetTool = 34501
                        End If
                        newImageSizeX.Focus()
                    End If
                Case Else

                    cropOff()
                    bleedOff()
                    resizeOff()
                    ReSizeButton.IsEnabled = False
                    CropButton.IsEnabled = False
                    BleedButton.IsEnabled = False

            End Select
        Else
            cropOff()
            bleedOff()
            resizeOff()
            ReSizeButton.IsEnabled = False
            CropButton.IsEnabled = False
            BleedButton.IsEnabled = False

        End If
    End Sub

    ''' <summary>
    ''' Converts a length in the given cdrUnit to pixels at documentResolution: 2 in at 300 dpi is
    ''' 600, and 25.4 mm or 2.54 cm is 300. Pixels pass through unchanged, and any other unit is
    ''' read as inches. The Double result is not rounded; callers that assign it to Integer get VB's
    ''' round-half-to-even conversion.
    ''' </summary>
    Public Function toPixels(ByVal units As Integer, ByVal nonPixelMesure As Double, ByVal documentResolution As Integer)

        Dim pixelMesure As Double

        If units = cdrUnit.cdrInch Then
            pixelMesure = (nonPixelMesure * documentResolution)

        ElseIf units = cdrUnit.cdrPixel Then
            pixelMesure = (nonPixelMesure)

        ElseIf units = cdrUnit.cdrMillimeter Then
            pixelMesure = (nonPixelMesure * documentResolution) / 25.4

        ElseIf units = cdrUnit.cdrCentimeter Then
            pixelMesure = (nonPixelMesure * documentResolution) / 2.54

        Else
            pixelMesure = (nonPixelMesure * documentResolution)
        End If

        Return pixelMesure

    End Function


    ''' <summary>
    ''' Inverse of toPixels: 150 px at 300 dpi is 0.5 in, 12.7 mm or 1.27 cm, and any unit not
    ''' listed is taken as inches. pixelMesure is Integer, so a fractional argument is rounded to a
    ''' whole pixel first.
    ''' </summary>
    Public Function fromPixels(ByVal units As Integer, ByVal pixelMesure As Integer, ByVal documentResolution As Integer)

        ' The result is an unrounded Double, so the box text can carry many digits until a
        ' six-character cut is applied.
        If units = cdrUnit.cdrInch Then
            Return pixelMesure / documentResolution

        ElseIf units = cdrUnit.cdrPixel Then
            Return pixelMesure

        ElseIf units = cdrUnit.cdrMillimeter Then
            Return (pixelMesure / documentResolution) * 25.4


        ElseIf units = cdrUnit.cdrCentimeter Then
            Return (pixelMesure / documentResolution) * 2.54

        Else
            Return (pixelMesure / documentResolution)
        End If

    End Function

    ''' <summary>
    ''' Stores the ruler unit and writes its localized label next to every size field. Unsupported
    ''' units reuse the inch label at index 0, matching the inch fallback in toPixels. Resolution is
    ''' always labelled dpi.
    ''' </summary>
    Public Function setUnitsAndResolution(ByVal units As Integer)


        currentUnit = units

        If units = cdrUnit.cdrInch Then

            ' currentUnitCode receives the same label, for use in error tooltips.
            currentUnitCode = Prep_and_Stretch_units(0)
            imageResolutionType.Text = "dpi"
            newImageResolutionType.Text = "dpi"

            imageSizeUnitTypeY.Text = Prep_and_Stretch_units(0)
            imageSizeUnitTypeX.Text = Prep_and_Stretch_units(0)
            imageReSizeUnitTypeY.Text = Prep_and_Stretch_units(0)
            imageReSizeUnitTypeX.Text = Prep_and_Stretch_units(0)
            newImageSizeUnitTypeY.Text = Prep_and_Stretch_units(0)
            newImageSizeUnitTypeX.Text = Prep_and_Stretch_units(0)
            bleedUnitType.Text = Prep_and_Stretch_units(0)
            imageStretchValueType.Text = Prep_and_Stretch_units(0)


        ElseIf units = cdrUnit.cdrPixel Then

            ' Pixel label at index 2; millimetre uses index 3 and centimetre index 1 below.
            currentUnitCode = Prep_and_Stretch_units(2)
            imageResolutionType.Text = "dpi"
            newImageResolutionType.Text = "dpi"

            imageSizeUnitTypeY.Text = Prep_and_Stretch_units(2)
            imageSizeUnitTypeX.Text = Prep_and_Stretch_units(2)
            imageReSizeUnitTypeY.Text = Prep_and_Stretch_units(2)
            imageReSizeUnitTypeX.Text = Prep_and_Stretch_units(2)
            newImageSizeUnitTypeY.Text = Prep_and_Stretch_units(2)
            newImageSizeUnitTypeX.Text = Prep_and_Stretch_units(2)
            bleedUnitType.Text = Prep_and_Stretch_units(2)
            imageStretchValueType.Text = Prep_and_Stretch_units(2)


        ElseIf units = cdrUnit.cdrMillimeter Then

            currentUnitCode = Prep_and_Stretch_units(3)
            imageResolutionType.Text = "dpi"
            newImageResolutionType.Text = "dpi"

            imageSizeUnitTypeY.Text = Prep_and_Stretch_units(3)
            imageSizeUnitTypeX.Text = Prep_and_Stretch_units(3)
            imageReSizeUnitTypeY.Text = Prep_and_Stretch_units(3)
            imageReSizeUnitTypeX.Text = Prep_and_Stretch_units(3)
            newImageSizeUnitTypeY.Text = Prep_and_Stretch_units(3)
            newImageSizeUnitTypeX.Text = Prep_and_Stretch_units(3)
            bleedUnitType.Text = Prep_and_Stretch_units(3)
            imageStretchValueType.Text = Prep_and_Stretch_units(3)

        ElseIf units = cdrUnit.cdrCentimeter Then

            currentUnitCode = Prep_and_Stretch_units(1)
            imageResolutionType.Text = "dpi"
            newImageResolutionType.Text = "dpi"

            imageSizeUnitTypeY.Text = Prep_and_Stretch_units(1)
            imageSizeUnitTypeX.Text = Prep_and_Stretch_units(1)
            imageReSizeUnitTypeY.Text = Prep_and_Stretch_units(1)
            imageReSizeUnitTypeX.Text = Prep_and_Stretch_units(1)
            newImageSizeUnitTypeY.Text = Prep_and_Stretch_units(1)
            newImageSizeUnitTypeX.Text = Prep_and_Stretch_units(1)
            bleedUnitType.Text = Prep_and_Stretch_units(1)
            imageStretchValueType.Text = Prep_and_Stretch_units(1)

        Else

            currentUnitCode = Prep_and_Stretch_units(0)
            imageResolutionType.Text = "dpi"
            newImageResolutionType.Text = "dpi"

            imageSizeUnitTypeY.Text = Prep_and_Stretch_units(0)
            imageSizeUnitTypeX.Text = Prep_and_Stretch_units(0)
            imageReSizeUnitTypeY.Text = Prep_and_Stretch_units(0)
            imageReSizeUnitTypeX.Text = Prep_and_Stretch_units(0)
            newImageSizeUnitTypeY.Text = Prep_and_Stretch_units(0)
            newImageSizeUnitTypeX.Text = Prep_and_Stretch_units(0)
            bleedUnitType.Text = Prep_and_Stretch_units(0)
            imageStretchValueType.Text = Prep_and_Stretch_units(0)
        End If

        Return "done"

    End Function
    ''' <summary>
    ''' Shown sizes are cut, not rounded, to six characters: 6.666666 becomes 6.6666. Assigning Text
    ''' raises TextChanged once more, and that second run finds the length within bounds.
    ''' </summary>
    Private Sub imageSizeX_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles imageSizeX.TextChanged
        If imageSizeX.Text.Length > 6 Then
            imageSizeX.Text = imageSizeX.Text.Substring(0, 6)
        End If

    End Sub

    Private Sub imageSizeY_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles imageSizeY.TextChanged
        If imageSizeY.Text.Length > 6 Then
            imageSizeY.Text = imageSizeY.Text.Substring(0, 6)
        End If
    End Sub

    ''' <summary>
    ''' updateCurrentImage subtracts twice this cut text from the sizes, so a long fraction loses
    ''' digits before that subtraction.
    ''' </summary>
    Private Sub imageStretchValue_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles imageStretchValue.TextChanged
        If imageStretchValue.Text.Length > 6 Then
            imageStretchValue.Text = imageStretchValue.Text.Substring(0, 6)
        End If
    End Sub
    ''' <summary>
    ''' Enables the resize inputs. With pixel rulers only the resolution box is editable, because
    ''' changing resolution leaves the pixel count, and so the shown size, unchanged. The apply
    ''' button is left alone; the TextChanged handlers enable it once an input is valid.
    ''' </summary>
    Public Function resizeOn()

        If CorelPP.ActiveDocument.Rulers.HUnits = cdrUnit.cdrPixel Then

            imageReSizeUnitTypeX.Visibility = Visibility.Visible
            imageReSizeUnitTypeY.Visibility = Visibility.Visible
            newImageResolutionType.Visibility = Visibility.Visible

            imageReSizeY.IsEnabled = False
            imageReSizeX.IsEnabled = False
            newImageResolution.IsEnabled = True
        Else
            imageReSizeUnitTypeX.Visibility = Visibility.Visible
            imageReSizeUnitTypeY.Visibility = Visibility.Visible
            newImageResolutionType.Visibility = Visibility.Visible

            imageReSizeY.IsEnabled = True
            imageReSizeX.IsEnabled = True
            newImageResolution.IsEnabled = True
        End If

        Return "done"


    End Function

    ''' <summary>
    ''' Hides the resize unit labels and disables all resize inputs together with the apply button.
    ''' </summary>
    Public Function resizeOff()


        imageReSizeUnitTypeX.Visibility = Visibility.Hidden
        imageReSizeUnitTypeY.Visibility = Visibility.Hidden
        newImageResolutionType.Visibility = Visibility.Hidden

        imageReSizeButton.IsEnabled = False
        imageReSizeY.IsEnabled = False
        imageReSizeX.IsEnabled = False
        newImageResolution.IsEnabled = False
        Return "done"

    End Function

    ''' <summary>
    ''' Enables the crop size boxes and the clear button. The crop and adjust buttons are enabled
    ''' only by cropPreview or by the prefill in updateCurrentImage.
    ''' </summary>
    Public Function cropOn()


        newImageSizeUnitTypeX.Visibility = Visibility.Visible
        newImageSizeUnitTypeY.Visibility = Visibility.Visible

        newImageSizeX.IsEnabled = True
        newImageSizeY.IsEnabled = True


        clearlCropImage.IsEnabled = True

        Return "done"

    End Function

    ''' <summary>
    ''' Disables the crop inputs and buttons, ends any adjust session and puts tool 34501 back.
    ''' Leaving the crop panel therefore never leaves tool 34509 active.
    ''' </summary>
    Public Function cropOff()


        newImageSizeX.IsEnabled = False
        newImageSizeY.IsEnabled = False

        cropImageButton.IsEnabled = False

        ajustCropButton.IsEnabled = False
        clearlCropImage.IsEnabled = False
        newImageSizeUnitTypeX.Visibility = Visibility.Hidden
        newImageSizeUnitTypeY.Visibility = Visibility.Hidden


        If ajustSizeInProgress Then
            ajustSizeInProgress = False

        End If
        If currentSetTool <> 34501 Then
            SetActiveTool(34501)
            currentSetTool = 34501
        End If

        Return "done"

    End Function

    ''' <summary>
    ''' Enables the depth input, the clear button and both style buttons; callers then disable the
    ''' button of the current style. Apply stays as it is until bleedValue_TextChanged accepts a
    ''' depth.
    ''' </summary>
    Public Function bleedOn()


        bleedUnitType.Visibility = Visibility.Visible

        bleedValue.IsEnabled = True

        clearlBleedButton.IsEnabled = True

        StretchTypeBleed.IsEnabled = True
        StretchTypeMirror.IsEnabled = True
        Return "done"

    End Function

    ''' <summary>
    ''' Disables every bleed control, including apply and both style buttons, and hides the unit
    ''' label.
    ''' </summary>
    Public Function bleedOff()

        bleedUnitType.Visibility = Visibility.Hidden


        bleedValue.IsEnabled = False
        applyBleedButton.IsEnabled = False
        clearlBleedButton.IsEnabled = False

        StretchTypeBleed.IsEnabled = False
        StretchTypeMirror.IsEnabled = False
        Return "done"

    End Function
    'RESIZE TOOL BUTTON

    Private Sub ReSizeButton_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles ReSizeButton.GotFocus
        ' A focused button turns light blue, and the matching LostFocus handler restores
        ' originalBackgroundColor. The same pair of handlers is repeated for every button in the
        ' docker.
        ReSizeButton.Background = System.Windows.Media.Brushes.LightBlue

    End Sub

    Private Sub ReSizeButton_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles ReSizeButton.LostFocus
        ReSizeButton.Background = originalBackgroundColor

    End Sub

    Private Sub CropButton_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles CropButton.GotFocus
        CropButton.Background = System.Windows.Media.Brushes.LightBlue

    End Sub

    Private Sub CropButton_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles CropButton.LostFocus
        CropButton.Background = originalBackgroundColor

    End Sub

    Private Sub BleedButton_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles BleedButton.GotFocus
        BleedButton.Background = System.Windows.Media.Brushes.LightBlue


    End Sub

    Private Sub BleedButton_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles BleedButton.LostFocus
        BleedButton.Background = originalBackgroundColor

    End Sub

    Private Sub ReSizeButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ReSizeButton.Click
        ' Shows the resize grid and copies the current size and resolution into the inputs. It
        ' then drops any mask, refreshes and focuses width. updateCurrentImage only overwrites
        ' these inputs if the document differs from currentActiveDocument.
        If Not CorelPP.ActiveDocument Is Nothing Then
            ResizeGrid.Visibility = Visibility.Visible
            CropGrid.Visibility = Visibility.Hidden
            BleedGrid.Visibility = Visibility.Hidden
            currentTab = "Resize"
            resizeOn()
            ReSizeButton.IsEnabled = False
            CropButton.IsEnabled = True
            BleedButton.IsEnabled = True

            imageReSizeY.Text = imageSizeY.Text
            imageReSizeX.Text = imageSizeX.Text
            newImageResolution.Text = imageResolution.Text
            If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                CorelPP.ActiveDocument.Mask.Delete()
            End If
            updateCurrentImage()
            imageReSizeX.Focus()
        Else
            cropOff()
            bleedOff()
            resizeOff()
            ReSizeButton.IsEnabled = False
            CropButton.IsEnabled = False
            BleedButton.IsEnabled = False

        End If
    End Sub

    'RESIZE FUNCTION


    Public Function resizeImage()

        ' Applies the resize. Height is checked first and then width; a non-numeric box is
        ' outlined red and nothing happens. Both sizes must be positive and the resolution at
        ' least 10. Only DpiX and DpiY change and pixels are not resampled, so 3000 px at 300 dpi
        ' goes from 10 in to 7.5 in at 400 dpi. Focus returns to width in every case.
        If Not IsNumeric(imageReSizeY.Text) Then

            imageReSizeY.BorderBrush = Brushes.Red

        ElseIf Not IsNumeric(imageReSizeX.Text) Then


            imageReSizeX.BorderBrush = Brushes.Red
        Else


            newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)
            imageReSizeX.BorderBrush = Brushes.DarkGray

            imageReSizeY.BorderBrush = Brushes.DarkGray

            If CDbl(imageReSizeY.Text) > 0 And CDbl(imageReSizeX.Text) > 0 And CInt(newImageResolution.Text) > 9 Then

                CorelPP.ActiveDocument.DpiX = CInt(newImageResolution.Text)
                CorelPP.ActiveDocument.DpiY = CInt(newImageResolution.Text)
                imageReSizeButton.IsEnabled = False

                ' Refresh so the current-size fields show the physical size at the new resolution.
                updateCurrentImage()
            End If

        End If
        imageReSizeX.Focus()

        Return True

    End Function


    Private Sub imageReSizeButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles imageReSizeButton.Click

        resizeImage()
    End Sub


    ''' <summary>
    ''' Recomputes width and height from a resolution between 10 and 10000 and enables apply.
    ''' Outside that range, or with non-numeric text, the box turns red, apply is disabled and the
    ''' tooltip lists the limits. The Focus() call doubles as a guard: it fails while the size
    ''' handlers have made this box unfocusable, so their writes here do not trigger a second
    ''' recomputation.
    ''' </summary>
    Private Sub newImageResolution_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles newImageResolution.TextChanged

        If newImageResolution.Focus Then


            newImageResolution.MaxLength = 6


            ' Width and height are made unfocusable while calculateFromResolution writes their
            ' text. Their own TextChanged handlers then fail their Focus() check and do not derive
            ' a resolution back.
            imageReSizeX.Focusable = False
            imageReSizeY.Focusable = False

            If IsNumeric(newImageResolution.Text) Then

                ' 10 to 10000 dpi is the accepted range, the same range the size handlers use to
                ' derive their limits.
                If CInt(newImageResolution.Text) >= 10 And CInt(newImageResolution.Text) <= 10000 Then
                    calculateFromResolution(currentUnit, newImageResolution.Text)
                    imageReSizeButton.IsEnabled = True
                    imageReSizeX.BorderBrush = System.Windows.Media.Brushes.DarkGray
                    imageReSizeY.BorderBrush = System.Windows.Media.Brushes.DarkGray
                    newImageResolution.BorderBrush = Brushes.DarkGray
                    imageReSizeX.Foreground = System.Windows.Media.Brushes.Black
                    imageReSizeY.Foreground = System.Windows.Media.Brushes.Black
                    newImageResolution.Foreground = System.Windows.Media.Brushes.Black
                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)

                Else
                    imageReSizeButton.IsEnabled = False


                    newImageResolution.BorderBrush = System.Windows.Media.Brushes.Red
                    newImageResolution.Foreground = System.Windows.Media.Brushes.Red


                    ' The error tooltip is the base text, then the minimum and the maximum on
                    ' separate lines, each after its localized prefix, 20 or 21.
                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & "10" & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & "10000"
                End If

            Else


                imageReSizeButton.IsEnabled = False

                newImageResolution.BorderBrush = System.Windows.Media.Brushes.Red
                newImageResolution.Foreground = System.Windows.Media.Brushes.Red

                newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & "10" & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & "10000"


            End If
            ' Restores focusability so the user can tab into the size boxes again.
            imageReSizeX.Focusable = True
            imageReSizeY.Focusable = True


        End If



    End Sub


    ''' <summary>
    ''' Wheel up adds 1 and wheel down subtracts 1, within 10 to 10000. Values below 10 are raised
    ''' to 10 and values above 10000 lowered to 10000. At exactly 10000 wheeling up, or exactly 10
    ''' wheeling down, nothing changes. Non-numeric text is replaced by the current resolution.
    ''' Every Text change fires newImageResolution_TextChanged, which recomputes the sizes.
    ''' </summary>
    Private Sub newImageResolution_MouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs) Handles newImageResolution.MouseWheel

        If IsNumeric(newImageResolution.Text) Then

            If e.Delta() > 0 Then

                If CInt(newImageResolution.Text) >= 10 And CInt(newImageResolution.Text) < 10000 Then

                    newImageResolution.Text = CInt(newImageResolution.Text) + 1

                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)


                ElseIf CInt(newImageResolution.Text) < 10 Then
                    newImageResolution.Text = 10

                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & "10" & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & "10000"

                ElseIf CInt(newImageResolution.Text) > 10000 Then
                    newImageResolution.Text = 10000
                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & "10" & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & "10000"

                End If
            Else
                If CInt(newImageResolution.Text) > 10 And CInt(newImageResolution.Text) <= 10000 Then

                    newImageResolution.Text = CInt(newImageResolution.Text) - 1

                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)

                ElseIf CInt(newImageResolution.Text) < 10 Then
                    newImageResolution.Text = 10
                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)
                ElseIf CInt(newImageResolution.Text) > 10000 Then
                    newImageResolution.Text = 10000
                    newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8)

                End If
            End If
        Else

            newImageResolution.Text = imageResolution.Text
            newImageResolution.ToolTip = Prep_and_Stretch_Tooltip(8) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & "10" & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & "10000"

        End If
    End Sub


    ''' <summary>
    ''' Typing a height derives the resolution that produces it, then the width at that resolution.
    ''' multiplyer converts inches into the ruler unit: 25.4 for millimetres, 2.54 for centimetres,
    ''' otherwise 1. The limits are the heights at 10 and at 10000 dpi; with 2000 px in inches that
    ''' is 200 down to 0.2.
    ''' </summary>
    Private Sub imageReSizeY_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles imageReSizeY.TextChanged


        If imageReSizeY.Focus Then
            Dim multiplyer As Double = 1

            If CorelPP.ActiveDocument.Rulers.HUnits = cdrUnit.cdrMillimeter Then
                multiplyer = 25.4
            ElseIf CorelPP.ActiveDocument.Rulers.HUnits = cdrUnit.cdrCentimeter Then
                multiplyer = 2.54
            End If
            ' The Double is stored as text and cut to six characters, so the tooltip shows a short
            ' number.
            resizeHeightMax = imageHeight / 10 * multiplyer

            If resizeHeightMax.Length > 6 Then
                resizeHeightMax = resizeHeightMax.Substring(0, 6)
            End If

            resizeHeightMin = imageHeight / 10000 * multiplyer
            If resizeHeightMin.Length > 6 Then
                resizeHeightMin = resizeHeightMin.Substring(0, 6)
            End If

            imageReSizeY.MaxLength = 6


            ' Resolution and width are made unfocusable while this handler writes their text, so
            ' their TextChanged handlers stop at their failing Focus() check.
            newImageResolution.Focusable = False

            imageReSizeX.Focusable = False

            If IsNumeric(imageReSizeY.Text) Then

                ' Anything under the minimum, including 0, is rejected here, so zero never reaches
                ' the division below.
                If CDbl(imageReSizeY.Text) < CDbl(resizeHeightMin) Then
                    imageReSizeButton.IsEnabled = False
                    imageReSizeY.Foreground = System.Windows.Media.Brushes.Red
                    imageReSizeY.BorderBrush = System.Windows.Media.Brushes.Red



                    imageReSizeY.ToolTip = Prep_and_Stretch_Tooltip(6) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & resizeHeightMin & " " & currentUnitCode & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & resizeHeightMax & " " & currentUnitCode

                ElseIf imageHeight / (imageReSizeY.Text / multiplyer) >= 10 And imageHeight / (imageReSizeY.Text / multiplyer) <= 10000 Then


                    ' Example: 2000 px typed as 5 in gives 400 dpi, and a 3000 px width then shows
                    ' 7.5. The resolution is rounded with CInt, and the width is computed from
                    ' that rounded value.
                    newImageResolution.Text = CInt(imageHeight / (imageReSizeY.Text / multiplyer))

                    imageReSizeX.Text = ((imageWidth / CInt(newImageResolution.Text)) * multiplyer)
                    If imageReSizeX.Text.Length > 6 Then
                        imageReSizeX.Text = imageReSizeX.Text.Substring(0, 6)
                    End If


                    imageReSizeY.ToolTip = Prep_and_Stretch_Tooltip(6)
                    imageReSizeY.Foreground = System.Windows.Media.Brushes.Black
                    imageReSizeY.BorderBrush = System.Windows.Media.Brushes.DarkGray

                    imageReSizeX.ToolTip = Prep_and_Stretch_Tooltip(5)
                    imageReSizeX.Foreground = System.Windows.Media.Brushes.Black
                    imageReSizeX.BorderBrush = System.Windows.Media.Brushes.DarkGray
                    imageReSizeButton.IsEnabled = True


                Else

                    imageReSizeButton.IsEnabled = False
                    imageReSizeY.Foreground = System.Windows.Media.Brushes.Red
                    imageReSizeY.BorderBrush = System.Windows.Media.Brushes.Red



                    imageReSizeY.ToolTip = Prep_and_Stretch_Tooltip(6) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & resizeHeightMin & " " & currentUnitCode & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & resizeHeightMax & " " & currentUnitCode
                End If

            Else


                imageReSizeButton.IsEnabled = False
                imageReSizeY.Foreground = System.Windows.Media.Brushes.Red
                imageReSizeY.BorderBrush = System.Windows.Media.Brushes.Red


                imageReSizeY.ToolTip = Prep_and_Stretch_Tooltip(6) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & resizeHeightMin & " " & currentUnitCode & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & resizeHeightMax & " " & currentUnitCode


            End If


            ' Restores focusability once the dependent boxes have been written.
            newImageResolution.Focusable = True

            imageReSizeX.Focusable = True


        End If

    End Sub

    ''' <summary>
    ''' Mirrors imageReSizeY_TextChanged with width as the driving value. For example, 3000 px typed
    ''' as 12 in gives 250 dpi and a height of 8 for 2000 px.
    ''' </summary>
    Private Sub imageReSizeX_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles imageReSizeX.TextChanged

        If imageReSizeX.Focus Then

            Dim multiplyer As Double = 1
            If CorelPP.ActiveDocument.Rulers.HUnits = cdrUnit.cdrMillimeter Then
                multiplyer = 25.4
            ElseIf CorelPP.ActiveDocument.Rulers.HUnits = cdrUnit.cdrCentimeter Then
                multiplyer = 2.54
            End If

            ' The maximum width is the width at 10 dpi and the minimum is the width at 10000 dpi,
            ' both in the ruler unit.
            resizeWidthMax = imageWidth / 10 * multiplyer

            If resizeWidthMax.Length > 6 Then
                resizeWidthMax = resizeWidthMax.Substring(0, 6)
            End If


            resizeWidthMin = imageWidth / 10000 * multiplyer
            If resizeWidthMin.Length > 6 Then
                resizeWidthMin = resizeWidthMin.Substring(0, 6)
            End If


            imageReSizeX.MaxLength = 6


            newImageResolution.Focusable = False

            imageReSizeY.Focusable = False

            If IsNumeric(imageReSizeX.Text) Then

                ' Below the minimum the entry is rejected before dividing. Above the maximum the
                ' derived resolution falls under 10, and the range check below rejects it.
                If CDbl(imageReSizeX.Text) < CDbl(resizeWidthMin) Then
                    imageReSizeButton.IsEnabled = False
                    imageReSizeX.Foreground = System.Windows.Media.Brushes.Red
                    imageReSizeX.BorderBrush = System.Windows.Media.Brushes.Red


                    imageReSizeX.ToolTip = Prep_and_Stretch_Tooltip(5) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & resizeWidthMin & " " & currentUnitCode & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & resizeWidthMax & " " & currentUnitCode

                ElseIf imageWidth / (imageReSizeX.Text / multiplyer) >= 10 And imageWidth / (imageReSizeX.Text / multiplyer) <= 10000 Then


                    newImageResolution.Text = CInt(imageWidth / (imageReSizeX.Text / multiplyer))

                    imageReSizeY.Text = (imageHeight / CInt(newImageResolution.Text)) * multiplyer
                    If imageReSizeY.Text.Length > 6 Then
                        imageReSizeY.Text = imageReSizeY.Text.Substring(0, 6)
                    End If

                    imageReSizeX.ToolTip = Prep_and_Stretch_Tooltip(5)
                    imageReSizeX.Foreground = System.Windows.Media.Brushes.Black
                    imageReSizeX.BorderBrush = System.Windows.Media.Brushes.DarkGray

                    imageReSizeY.ToolTip = Prep_and_Stretch_Tooltip(6)
                    imageReSizeY.Foreground = System.Windows.Media.Brushes.Black
                    imageReSizeY.BorderBrush = System.Windows.Media.Brushes.DarkGray
                    imageReSizeButton.IsEnabled = True


                Else

                    imageReSizeButton.IsEnabled = False
                    imageReSizeX.Foreground = System.Windows.Media.Brushes.Red
                    imageReSizeX.BorderBrush = System.Windows.Media.Brushes.Red

                    imageReSizeX.ToolTip = Prep_and_Stretch_Tooltip(5) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & resizeWidthMin & " " & currentUnitCode & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & resizeWidthMax & " " & currentUnitCode
                End If

            Else


                imageReSizeButton.IsEnabled = False
                imageReSizeX.Foreground = System.Windows.Media.Brushes.Red
                imageReSizeX.BorderBrush = System.Windows.Media.Brushes.Red


                imageReSizeX.ToolTip = Prep_and_Stretch_Tooltip(5) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & resizeWidthMin & " " & currentUnitCode & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & resizeWidthMax & " " & currentUnitCode

            End If
            newImageResolution.Focusable = True

            imageReSizeY.Focusable = True

        End If

    End Sub



    ''' <summary>
    ''' Puts the document's current size and resolution back into the resize inputs and disables
    ''' apply until something is edited again. Focus then goes to width.
    ''' </summary>
    Private Sub clearlImageReSize_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles clearlImageReSize.Click
        imageReSizeY.Text = imageSizeY.Text
        imageReSizeX.Text = imageSizeX.Text
        newImageResolution.Text = imageResolution.Text

        imageReSizeButton.IsEnabled = False
        imageReSizeX.Focus()
    End Sub

    ''' <summary>
    ''' Writes the physical size the unresampled image would have at Resolution. For example, 3000 ×
    ''' 2000 px at 250 dpi is 12 × 8 in, or 304.8 × 203.2 mm. In pixel units the pixel counts are
    ''' shown unchanged. Both results are cut to six characters, so 6.666666 becomes 6.6666. Returns
    ''' 0.
    ''' </summary>
    Public Function calculateFromResolution(ByVal CurrentUnit As Integer, ByVal Resolution As Integer) As Integer
        If CurrentUnit = cdrUnit.cdrInch Then
            imageReSizeX.Text = imageWidth / Resolution

            imageReSizeY.Text = imageHeight / Resolution

        ElseIf CurrentUnit = cdrUnit.cdrPixel Then
            imageReSizeX.Text = imageWidth

            imageReSizeY.Text = imageHeight


        ElseIf CurrentUnit = cdrUnit.cdrMillimeter Then
            imageReSizeX.Text = (imageWidth / Resolution) * 25.4

            imageReSizeY.Text = (imageHeight / Resolution) * 25.4

        ElseIf CurrentUnit = cdrUnit.cdrCentimeter Then
            imageReSizeX.Text = (imageWidth / Resolution) * 2.54

            imageReSizeY.Text = (imageHeight / Resolution) * 2.54

        Else
            imageReSizeX.Text = imageWidth / Resolution

            imageReSizeY.Text = imageHeight / Resolution
        End If


        If imageReSizeY.Text.Length > 6 Then
            imageReSizeY.Text = imageReSizeY.Text.Substring(0, 6)
        End If

        If imageReSizeX.Text.Length > 6 Then
            imageReSizeX.Text = imageReSizeX.Text.Substring(0, 6)
        End If
        Return 0
    End Function


    ''' <summary>
    ''' Inverse of calculateFromResolution: the resolution at which pixelMesure pixels measure
    ''' imageReSize units, rounded with Math.Round, which sends halves to the even number. 3000 px
    ''' over 10 in gives 300, and over 254 mm gives 3000 / 254 × 25.4 = 300. Other units, pixels
    ''' included, use factor 1.
    ''' </summary>
    Public Function calculateNewResolution(ByVal units As Integer, ByVal pixelMesure As Integer, ByVal imageReSize As Double)

        Dim newResolution As Integer

        If units = cdrUnit.cdrInch Then
            newResolution = CInt(Math.Round(pixelMesure / imageReSize, 0))

        ElseIf units = cdrUnit.cdrMillimeter Then
            newResolution = CInt(Math.Round((pixelMesure / imageReSize) * 25.4, 0))


        ElseIf units = cdrUnit.cdrCentimeter Then
            newResolution = CInt(Math.Round((pixelMesure / imageReSize) * 2.54, 0))

        Else
            newResolution = CInt(Math.Round((pixelMesure / imageReSize) * 1, 0))
        End If

        Return newResolution

    End Function


    ''' <summary>
    ''' Selecting all text on focus lets a newly typed number replace the old one. The other input
    ''' boxes use the same handler pattern.
    ''' </summary>
    Private Sub imageReSizeX_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles imageReSizeX.GotFocus
        imageReSizeX.SelectAll()
    End Sub

    Private Sub imageReSizeY_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles imageReSizeY.GotFocus
        imageReSizeY.SelectAll()
    End Sub

    Private Sub newImageResolution_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles newImageResolution.GotFocus
        newImageResolution.SelectAll()
    End Sub


    Private Sub clearlImageReSize_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles clearlImageReSize.GotFocus
        clearlImageReSize.Background = System.Windows.Media.Brushes.LightBlue

    End Sub

    Private Sub clearlImageReSize_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles clearlImageReSize.LostFocus
        clearlImageReSize.Background = originalBackgroundColor

    End Sub

    Private Sub imageReSizeButton_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles imageReSizeButton.GotFocus
        imageReSizeButton.Background = System.Windows.Media.Brushes.LightBlue

    End Sub

    Private Sub imageReSizeButton_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles imageReSizeButton.LostFocus
        ' Action buttons restore originalBackgroundButtonColor, which the constructor set to the
        ' same brush as originalBackgroundColor.
        imageReSizeButton.Background = originalBackgroundButtonColor

    End Sub

    ''' <summary>
    ''' Enter applies the resize only while apply is enabled, that is after the last edit passed
    ''' validation. The height and resolution boxes behave the same way.
    ''' </summary>
    Private Sub imageReSizeX_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles imageReSizeX.KeyDown
        If e.Key = System.Windows.Input.Key.Return Then

            If imageReSizeButton.IsEnabled Then
                resizeImage()

            End If
        End If
    End Sub

    Private Sub imageReSizeY_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles imageReSizeY.KeyDown

        If e.Key = System.Windows.Input.Key.Return Then

            If imageReSizeButton.IsEnabled Then
                resizeImage()

            End If
        End If

    End Sub

    Private Sub newImageResolution_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles newImageResolution.KeyDown

        If e.Key = System.Windows.Input.Key.Return Then

            If imageReSizeButton.IsEnabled Then
                resizeImage()

            End If
        End If
    End Sub

    ' _______________________________________________________________________________________________________________________

    '   CROP TOOL BUTTON
    ' -----------------------------------------------------------------------------------------------------------------------
    ' CROP

    Private Sub CropButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles CropButton.Click
        ' Shows the crop grid with empty size boxes and no mask, so the user starts from nothing.
        ' Emptying the boxes fires their validation, which keeps crop and adjust disabled until
        ' both sizes are valid.
        If Not CorelPP.ActiveDocument Is Nothing Then
            ResizeGrid.Visibility = Visibility.Hidden
            CropGrid.Visibility = Visibility.Visible
            BleedGrid.Visibility = Visibility.Hidden
            currentTab = "Crop"
            cropOn()

            ReSizeButton.IsEnabled = True
            CropButton.IsEnabled = False
            BleedButton.IsEnabled = True

            newImageSizeY.Text = ""
            newImageSizeX.Text = ""
            If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                CorelPP.ActiveDocument.Mask.Delete()
            End If

            updateCurrentImage()
            newImageSizeX.Focus()
        Else
            cropOff()
            bleedOff()
            resizeOff()
            ReSizeButton.IsEnabled = False
            CropButton.IsEnabled = False
            BleedButton.IsEnabled = False

        End If
    End Sub

    ''' <summary>
    ''' Crops the document to the current mask, removes the mask and returns to tool 34501, leaving
    ''' the panel ready for another crop. The boxes are emptied first, which fires their validation
    ''' and disables crop and adjust. updateCurrentImage then reloads the cropped size and limits.
    ''' </summary>
    Public Function cropImage()

        newImageSizeX.Text = ""
        newImageSizeY.Text = ""
        ' CropToMask uses the mask cropPreview sized and centred, or the one reshaped during an
        ' adjust session.
        CorelPP.ActiveDocument.CropToMask()
        CorelPP.ActiveDocument.Mask.Overlay = False
        CorelPP.ActiveDocument.Mask.Delete()
        cropImageButton.IsEnabled = False
        ajustCropButton.IsEnabled = False

        imageWidth = toPixels(currentUnit, imageSizeX.Text, CorelPP.ActiveDocument.DpiX)
        imageHeight = toPixels(currentUnit, imageSizeY.Text, CorelPP.ActiveDocument.DpiY)
        newImageSizeX.IsEnabled = True
        newImageSizeY.IsEnabled = True

        updateCurrentImage()
        If currentSetTool <> 34501 Then
            SetActiveTool(34501)
            currentSetTool = 34501
        End If
        ajustSizeInProgress = False

        newImageSizeX.Focus()
        Return True
    End Function

    Private Sub cropImageButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles cropImageButton.Click
        cropImage()

    End Sub


    ''' <summary>
    ''' Accepts a crop height above 0 and not above the current image height in the same units,
    ''' resets the colours and returns True. Otherwise the box turns red, its tooltip shows the
    ''' maximum, crop and adjust are disabled, and it returns False. Empty text counts as
    ''' non-numeric.
    ''' </summary>
    Public Function validateNewImgeSizeY()
        If IsNumeric(newImageSizeY.Text) Then

            If CDbl(newImageSizeY.Text) <= 0 Then
                newImageSizeY.ToolTip = Prep_and_Stretch_Tooltip(6) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & imageSizeY.Text & " " & currentUnitCode
                newImageSizeY.Foreground = System.Windows.Media.Brushes.Red
                newImageSizeY.BorderBrush = System.Windows.Media.Brushes.Red
                ajustCropButton.IsEnabled = False
                cropImageButton.IsEnabled = False

            ElseIf CDbl(newImageSizeY.Text) > CDbl(imageSizeY.Text) Then
                newImageSizeY.ToolTip = Prep_and_Stretch_Tooltip(6) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & imageSizeY.Text & " " & currentUnitCode
                newImageSizeY.Foreground = System.Windows.Media.Brushes.Red
                newImageSizeY.BorderBrush = System.Windows.Media.Brushes.Red

                ajustCropButton.IsEnabled = False
                cropImageButton.IsEnabled = False

            Else


                newImageSizeY.BorderBrush = Brushes.DarkGray

                newImageSizeY.Foreground = System.Windows.Media.Brushes.Black
                Return True

            End If

        Else

            newImageSizeY.ToolTip = Prep_and_Stretch_Tooltip(6) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & imageSizeY.Text & " " & currentUnitCode
            newImageSizeY.Foreground = System.Windows.Media.Brushes.Red
            newImageSizeY.BorderBrush = System.Windows.Media.Brushes.Red
            ajustCropButton.IsEnabled = False
            cropImageButton.IsEnabled = False

        End If
        Return False

    End Function

    ''' <summary>
    ''' Applies the same rule to width against imageSizeX. Unlike the height check, it also restores
    ''' the plain tooltip when the value is valid.
    ''' </summary>
    Public Function validateNewImgeSizeX()
        If IsNumeric(newImageSizeX.Text) Then

            If CDbl(newImageSizeX.Text) <= 0 Then

                newImageSizeX.ToolTip = Prep_and_Stretch_Tooltip(5) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & imageSizeX.Text & " " & currentUnitCode
                newImageSizeX.Foreground = System.Windows.Media.Brushes.Red
                newImageSizeX.BorderBrush = System.Windows.Media.Brushes.Red
                ajustCropButton.IsEnabled = False
                cropImageButton.IsEnabled = False

            ElseIf CDbl(newImageSizeX.Text) > CDbl(imageSizeX.Text) Then

                newImageSizeX.ToolTip = Prep_and_Stretch_Tooltip(5) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & imageSizeX.Text & " " & currentUnitCode
                newImageSizeX.Foreground = System.Windows.Media.Brushes.Red
                newImageSizeX.BorderBrush = System.Windows.Media.Brushes.Red
                ajustCropButton.IsEnabled = False
                cropImageButton.IsEnabled = False

            Else

                newImageSizeX.BorderBrush = Brushes.DarkGray

                newImageSizeX.Foreground = System.Windows.Media.Brushes.Black

                newImageSizeX.ToolTip = Prep_and_Stretch_Tooltip(5)
                Return True

            End If
        Else


            newImageSizeX.ToolTip = Prep_and_Stretch_Tooltip(5) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & imageSizeX.Text & " " & currentUnitCode

            newImageSizeX.Foreground = System.Windows.Media.Brushes.Red
            newImageSizeX.BorderBrush = System.Windows.Media.Brushes.Red
            ajustCropButton.IsEnabled = False
            cropImageButton.IsEnabled = False

        End If
        Return False

    End Function
    Private Sub newImageSizeX_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles newImageSizeX.TextChanged

        newImageSizeX.MaxLength = 6


        ' And, not AndAlso, evaluates both validators, so both boxes get their colours updated
        ' even when the first one fails. cropPreview runs only when both pass. The height box uses
        ' the same combination.
        If validateNewImgeSizeY() And validateNewImgeSizeX() Then

            cropPreview()

        End If

    End Sub

    Private Sub newImageSizeY_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles newImageSizeY.TextChanged

        newImageSizeY.MaxLength = 6
        If validateNewImgeSizeY() And validateNewImgeSizeX() Then

            cropPreview()

        End If
    End Sub

    ''' <summary>
    ''' Switches the application's active tool through its CorelScript interface. Callers update
    ''' currentSetTool themselves.
    ''' </summary>
    Private Sub SetActiveTool(ByVal toolID As Integer)
        CorelPP.CorelScript.SetActiveTool(toolID)
    End Sub

    ''' <summary>
    ''' Starts an adjust session: the size boxes are locked and tool 34509 is activated so the mask
    ''' can be changed in the document. Docker_stage_MouseEnter ends the session when the pointer
    ''' returns, copying the mask size into the boxes and restoring tool 34501.
    ''' </summary>
    Private Sub ajustCropButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ajustCropButton.Click
        ajustSizeInProgress = True

        ajustCropButton.IsEnabled = False

        newImageSizeX.IsEnabled = False
        newImageSizeY.IsEnabled = False
        If currentSetTool <> 34509 Then
            SetActiveTool(34509)
            currentSetTool = 34509
        End If
    End Sub

    ''' <summary>
    ''' Copies the mask size into the crop boxes in current units and restores tool 34501, the same
    ''' steps MouseEnter takes at the end of an adjust session.
    ''' </summary>
    Public Function cropUpdate()

        newImageSizeX.Text = fromPixels(currentUnit, CorelPP.ActiveDocument.Mask.SizeWidth, documentResolutionX)
        newImageSizeY.Text = fromPixels(currentUnit, CorelPP.ActiveDocument.Mask.SizeHeight, documentResolutionY)
        If currentSetTool <> 34501 Then
            SetActiveTool(34501)
            currentSetTool = 34501
        End If
        Return "done"
    End Function
    ''' <summary>
    ''' Turns valid crop sizes into a centred mask preview. A ratio beyond 5 : 1 in either direction
    ''' is refused by disabling crop and adjust: 11 × 2 fails because 2 × 5 = 10 is less than 11.
    ''' Otherwise the mask is reset to the whole image, resized to the crop size and centred. A 2000
    ''' px crop on a 3000 px image starts at 500.
    ''' </summary>
    Public Function cropPreview()


        ' CInt rounds each side before the comparison, so 10 × 2.4 compares 2 × 5 = 10 with 10 and
        ' passes.
        If CInt(newImageSizeY.Text) * 5 < CInt(newImageSizeX.Text) Then

            ajustCropButton.IsEnabled = False
            cropImageButton.IsEnabled = False
        ElseIf CInt(newImageSizeX.Text) * 5 < CInt(newImageSizeY.Text) Then

            ajustCropButton.IsEnabled = False
            cropImageButton.IsEnabled = False
        Else

            If StertchOn Then
                ' ClearStretch may ask to merge layers and shrinks the canvas, and it ends with
                ' updateCurrentImage. imageWidth and imageHeight below therefore describe the
                ' image without its margin.
                ClearStretch()
            End If

            CropSizeHeight = toPixels(currentUnit, newImageSizeY.Text, CorelPP.ActiveDocument.DpiY)
            CropSizeWidth = toPixels(currentUnit, newImageSizeX.Text, CorelPP.ActiveDocument.DpiX)

            newImageSizeY.BorderBrush = Brushes.DarkGray

            newImageSizeY.Foreground = System.Windows.Media.Brushes.Black

            newImageSizeX.BorderBrush = Brushes.DarkGray

            newImageSizeX.Foreground = System.Windows.Media.Brushes.Black


            ' SelectAll resets the mask to the full image, so each preview starts from a known
            ' mask before being resized.
            CorelPP.ActiveDocument.Mask.SelectAll()
            CorelPP.ActiveDocument.Mask.Overlay = True
            ajustCropButton.IsEnabled = True
            cropImageButton.IsEnabled = True
            CorelPP.ActiveDocument.Mask.SetSize(CropSizeWidth, CropSizeHeight)

            ' A position is written only when it differs from the centred value, compared after
            ' CInt rounding.
            If CorelPP.ActiveDocument.Mask.PositionX <> CInt((imageWidth - CropSizeWidth) / 2) Then


                CorelPP.ActiveDocument.Mask.PositionX = (imageWidth - CropSizeWidth) / 2

            End If


            If CorelPP.ActiveDocument.Mask.PositionY <> CInt((imageHeight - CropSizeHeight) / 2) Then

                CorelPP.ActiveDocument.Mask.PositionY = (imageHeight - CropSizeHeight) / 2

            End If
        End If

        Return "done"

    End Function

    ''' <summary>
    ''' Resets the crop panel: empty boxes, crop disabled, size boxes unlocked, any adjust session
    ''' ended with tool 34501 restored, and the mask deleted. Focus moves to width only if the clear
    ''' button itself can take focus.
    ''' </summary>
    Private Sub clearlCropImage_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles clearlCropImage.Click
        newImageSizeX.Text = ""
        newImageSizeY.Text = ""
        cropImageButton.IsEnabled = False
        newImageSizeY.IsEnabled = True
        newImageSizeX.IsEnabled = True

        ajustSizeInProgress = False

        If currentSetTool <> 34501 Then
            SetActiveTool(34501)
            currentSetTool = 34501
        End If
        If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
            CorelPP.ActiveDocument.Mask.Delete()
        End If

        If clearlCropImage.Focus() Then
            newImageSizeX.Focus()
        End If

    End Sub

    Private Sub newImageSizeX_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles newImageSizeX.GotFocus
        newImageSizeX.SelectAll()
    End Sub

    Private Sub newImageSizeY_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles newImageSizeY.GotFocus
        newImageSizeY.SelectAll()
    End Sub

    Private Sub ajustCropButton_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles ajustCropButton.GotFocus
        ajustCropButton.Background = System.Windows.Media.Brushes.LightBlue

    End Sub

    Private Sub ajustCropButton_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles ajustCropButton.LostFocus
        ajustCropButton.Background = originalBackgroundColor

    End Sub

    Private Sub clearlCropImage_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles clearlCropImage.GotFocus
        clearlCropImage.Background = System.Windows.Media.Brushes.LightBlue

    End Sub

    Private Sub clearlCropImage_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles clearlCropImage.LostFocus
        clearlCropImage.Background = originalBackgroundColor

    End Sub

    Private Sub cropImageButton_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles cropImageButton.GotFocus
        cropImageButton.Background = System.Windows.Media.Brushes.LightBlue

    End Sub

    Private Sub cropImageButton_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles cropImageButton.LostFocus
        cropImageButton.Background = originalBackgroundButtonColor

    End Sub

    ''' <summary>
    ''' Enter crops only while the crop button is enabled, that is after cropPreview accepted the
    ''' sizes. The height box does the same.
    ''' </summary>
    Private Sub newImageSizeX_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles newImageSizeX.KeyDown
        If e.Key = System.Windows.Input.Key.Return Then

            If cropImageButton.IsEnabled Then
                cropImage()

            End If
        End If
    End Sub

    Private Sub newImageSizeY_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles newImageSizeY.KeyDown
        If e.Key = System.Windows.Input.Key.Return Then

            If cropImageButton.IsEnabled Then
                cropImage()

            End If
        End If
    End Sub

    ' _______________________________________________________________________________________________________________________

    '   BLEED TOOL BUTTON
    ' -----------------------------------------------------------------------------------------------------------------------
    ' BLEED

    Private Sub BleedButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BleedButton.Click
        ' Shows the bleed grid under the tab name "Stretch", the name the constructor and
        ' MouseEnter use for this panel. The depth box gets the existing margin depth, or 0, and
        ' the selected style button is disabled again after bleedOn enabled both.
        If Not CorelPP.ActiveDocument Is Nothing Then
            ResizeGrid.Visibility = Visibility.Hidden
            CropGrid.Visibility = Visibility.Hidden
            BleedGrid.Visibility = Visibility.Visible
            currentTab = "Stretch"
            bleedOn()
            ReSizeButton.IsEnabled = True
            CropButton.IsEnabled = True
            BleedButton.IsEnabled = False


            If Not CorelPP.ActiveDocument.Mask.IsEmpty Then
                CorelPP.ActiveDocument.Mask.Delete()
            End If

            If StertchOn Then
                bleedValue.Text = imageStretchValue.Text
            Else

                bleedValue.Text = 0
            End If
            If StertchTypeOn = "MirrorOption" Then
                StretchTypeMirror.IsEnabled = False
                StretchTypeBleed.IsEnabled = True
            Else

                StretchTypeMirror.IsEnabled = True
                StretchTypeBleed.IsEnabled = False
            End If

            ' updateCurrentImage may set bleedValue again if the document changed since the last
            ' refresh.
            updateCurrentImage()
            bleedValue.Focus()
        Else
            cropOff()
            bleedOff()
            resizeOff()
            ReSizeButton.IsEnabled = False
            CropButton.IsEnabled = False
            BleedButton.IsEnabled = False

        End If
    End Sub

    Private Sub clearlBleedButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles clearlBleedButton.Click
        ClearStretch()
    End Sub
    ''' <summary>
    ''' Removes a margin made by applyBleed. The layer with the stretch tag in URLAddress is
    ''' deleted; the layer with the original tag in URLComment is untagged, turned into a mask, and
    ''' the document cropped to it before the layers are merged. If untagged layers also exist,
    ''' MergeLayersOK asks first, and Cancel leaves everything unchanged. Always returns False, and
    ''' the callers ignore the result.
    ''' </summary>
    Public Function ClearStretch()

        Dim isError As Boolean = False
        Dim originalFound As Boolean = False
        Dim stretchFound As Boolean = False
        ' Starts at the total and loses one for each tagged layer, ending as the count of untagged
        ' layers.
        Dim nbLayertotal As Integer = CorelPP.ActiveDocument.Layers.Count

        If CorelPP.ActiveDocument.Layers.Count > 0 Then

            For i = 1 To CorelPP.ActiveDocument.Layers.Count
                ' isError is declared once for the whole method, so after one failed name probe,
                ' the checks of every later layer in this and the following loops are skipped.
                Dim layerName
                Try
                    layerName = CorelPP.ActiveLayer.Name.ToString()
                Catch ex As Exception
                    isError = True
                End Try


                If Not isError Then

                    ' The two tag strings differ in capitalisation and are compared exactly, as
                    ' applyBleed and the two Stretch functions write them.
                    If (CorelPP.ActiveDocument.Layers.Item(i).URLAddress = "ThisIsTheStretch") Then

                        stretchFound = True
                        nbLayertotal -= 1
                    ElseIf CorelPP.ActiveDocument.Layers.Item(i).URLComment = "ThisisTheOriginal" Then
                        originalFound = True
                        nbLayertotal -= 1

                    End If

                End If


            Next
            ' Neither tag was found, so there is no margin to remove and only the refresh below
            ' runs.
            If stretchFound Or originalFound Then

                ' Only tagged layers exist, so the margin is removed without asking.
                If nbLayertotal = 0 Then

                    For i = 1 To CorelPP.ActiveDocument.Layers.Count
                        Dim layerName
                        Try
                            layerName = CorelPP.ActiveLayer.Name.ToString()
                        Catch ex As Exception
                            isError = True
                        End Try

                        If Not isError Then

                            If (CorelPP.ActiveDocument.Layers.Item(i).URLAddress = "ThisIsTheStretch") Then
                                CorelPP.ActiveDocument.Layers.Item(i).Activate()
                                CorelPP.ActiveLayer.Delete()

                            End If

                            ' Cropping to the mask made from that layer reduces the canvas to its
                            ' area, which removes the margin, before the remaining layers are
                            ' merged.
                            If CorelPP.ActiveDocument.Layers.Item(i).URLComment = "ThisisTheOriginal" Then
                                CorelPP.ActiveDocument.Layers.Item(i).Activate()
                                CorelPP.ActiveLayer.URLComment = ""
                                CorelPP.ActiveLayer.CreateMask()
                                CorelPP.ActiveDocument.CropToMask()
                                CorelPP.ActiveDocument.Mask.Delete()
                                CorelPP.ActiveDocument.Layers.Merge()
                            End If


                        End If


                    Next
                ElseIf MergeLayersOK() Then

                    For i = 1 To CorelPP.ActiveDocument.Layers.Count
                        Dim layerName
                        Try
                            layerName = CorelPP.ActiveLayer.Name.ToString()
                        Catch ex As Exception
                            isError = True
                        End Try

                        If Not isError Then

                            If (CorelPP.ActiveDocument.Layers.Item(i).URLAddress = "ThisIsTheStretch") Then
                                CorelPP.ActiveDocument.Layers.Item(i).Activate()
                                CorelPP.ActiveLayer.Delete()

                            End If

                            If CorelPP.ActiveDocument.Layers.Item(i).URLComment = "ThisisTheOriginal" Then
                                CorelPP.ActiveDocument.Layers.Item(i).Activate()
                                CorelPP.ActiveLayer.URLComment = ""
                                CorelPP.ActiveLayer.CreateMask()
                                CorelPP.ActiveDocument.CropToMask()
                                CorelPP.ActiveDocument.Mask.Delete()
                                CorelPP.ActiveDocument.Layers.Merge()
                            End If


                        End If


                    Next

                End If

            End If


        End If
        ' Refresh so StertchOn, the sizes and the depth limits match the document after removal,
        ' even when nothing was removed.
        updateCurrentImage()
        bleedValue.Focus()

        Return False

    End Function
    'BLEED FUNCTION


    Public Function applyBleed()
        ' Adds a margin of bleedValue depth in the chosen style. The depth must be numeric and
        ' positive. Any existing margin is removed first, and only then is the depth checked
        ' against minBleedDepth and maxBleedDepth, limits just recomputed by ClearStretch's
        ' refresh. The edge layers are merged into one layer named by Objects(1) and tagged with
        ' the depth in pixels: 0.5 in at 300 dpi stores 150.
        If IsNumeric(bleedValue.Text) And CDbl(bleedValue.Text) > 0 Then

            ClearStretch()


            If CDbl(bleedValue.Text) >= minBleedDepth And CDbl(bleedValue.Text) <= maxBleedDepth Then
                ' With layers present, all of them are merged into one after the user confirms. On
                ' Cancel no new margin is built, although ClearStretch has already run.
                If CorelPP.ActiveDocument.Layers.Count > 0 Then
                    If MergeLayersOK() Then
                        CorelPP.ActiveDocument.Layers.Merge()
                        If StertchTypeOn = "MirrorOption" Then

                            ' The depth is converted to whole pixels with DpiX only, because
                            ' StretchMirror and StretchBleed take an Integer.
                            StretchMirror(toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX))
                        Else
                            StretchBleed(toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX))
                        End If
                        ' Every layer except the one named by Objects(0) is selected and merged,
                        ' combining the edge layers made by the Stretch function.
                        CorelPP.ActiveDocument.Layers.AllExcluding(Prep_and_Stretch_Objects(0)).CreateSelection()
                        CorelPP.ActiveDocument.Layers.Selection.Merge()

                        ' The background is activated and converted to a layer. The resulting
                        ' active layer gets the margin name and the tags that updateCurrentImage
                        ' and ClearStretch look for.
                        CorelPP.ActiveDocument.Background.Activate()
                        CorelPP.ActiveDocument.Background.ConvertToLayer()

                        CorelPP.ActiveLayer.Name = Prep_and_Stretch_Objects(1)
                        ' URLComment stores the depth in pixels, so updateCurrentImage can show it
                        ' later in whatever ruler unit is active.
                        CorelPP.ActiveLayer.URLComment = toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX)
                        CorelPP.ActiveLayer.URLAddress = "ThisIsTheStretch"
                        updateCurrentImage()

                        bleedValue.BorderBrush = Brushes.DarkGray
                        bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16)
                    End If
                Else

                    If StertchTypeOn = "MirrorOption" Then
                        StretchMirror(toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX))

                    Else
                        ' At exactly 200% or 400% zoom, the zoom is moved by one percent while
                        ' StretchBleed runs and restored afterwards. Other zoom levels are left as
                        ' they are.
                        If CorelPP.ActiveWindow.Zoom = 200 Then
                            CorelPP.ActiveWindow.Zoom = 201
                            StretchBleed(toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX))
                            CorelPP.ActiveWindow.Zoom = 200
                        ElseIf CorelPP.ActiveWindow.Zoom = 400 Then
                            CorelPP.ActiveWindow.Zoom = 401
                            StretchBleed(toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX))
                            CorelPP.ActiveWindow.Zoom = 400
                        Else
                            StretchBleed(toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX))

                        End If

                    End If

                    CorelPP.ActiveDocument.Layers.AllExcluding(Prep_and_Stretch_Objects(0)).CreateSelection()
                    CorelPP.ActiveDocument.Layers.Selection.Merge()

                    CorelPP.ActiveDocument.Background.Activate()
                    CorelPP.ActiveDocument.Background.ConvertToLayer()

                    CorelPP.ActiveLayer.Name = Prep_and_Stretch_Objects(1)
                    CorelPP.ActiveLayer.URLComment = toPixels(currentUnit, bleedValue.Text, CorelPP.ActiveDocument.DpiX)
                    CorelPP.ActiveLayer.URLAddress = "ThisIsTheStretch"
                    updateCurrentImage()

                    bleedValue.BorderBrush = Brushes.DarkGray
                    bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16)
                End If
            Else
                ' Out of range: apply is disabled, the box turns red and the tooltip lists the
                ' allowed depths. Any margin ClearStretch removed above stays removed.
                applyBleedButton.IsEnabled = False


                bleedValue.BorderBrush = System.Windows.Media.Brushes.Red

                bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & minBleedDepth & " " & currentUnitCode & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & maxBleedDepth & " " & currentUnitCode


            End If
        Else

            applyBleedButton.IsEnabled = False

            bleedValue.BorderBrush = System.Windows.Media.Brushes.Red
            bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & minBleedDepth & " " & currentUnitCode & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & maxBleedDepth & " " & currentUnitCode


        End If
        bleedValue.Focus()

        Return True
    End Function

    Private Sub applyBleedButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles applyBleedButton.Click
        applyBleed()
    End Sub

    ''' <summary>
    ''' Enter applies only while bleedValue_TextChanged has left the apply button enabled.
    ''' </summary>
    Private Sub bleedValue_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles bleedValue.KeyDown
        If e.Key = System.Windows.Input.Key.Return Then

            If applyBleedButton.IsEnabled Then
                applyBleed()

            End If
        End If
    End Sub
    ''' <summary>
    ''' Validates the depth as it is typed. 0 is neutral: grey outline, tooltip with the limits,
    ''' apply unchanged. A value from minBleedDepth to maxBleedDepth enables apply. Anything else,
    ''' including non-numeric text, turns red and disables apply. MaxLength limits typing to 5
    ''' characters, while text set by code is cut to 6.
    ''' </summary>
    Private Sub bleedValue_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles bleedValue.TextChanged
        bleedValue.MaxLength = 5

        If bleedValue.Text.Length > 6 Then
            bleedValue.Text = bleedValue.Text.Substring(0, 6)
        End If

        If IsNumeric(bleedValue.Text) Then

            If CDbl(bleedValue.Text) = 0 Then

                bleedValue.BorderBrush = System.Windows.Media.Brushes.DarkGray

                bleedValue.Foreground = System.Windows.Media.Brushes.Black

                bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & minBleedDepth & " " & currentUnitCode & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & maxBleedDepth & " " & currentUnitCode

            ElseIf CDbl(bleedValue.Text) >= minBleedDepth And CDbl(bleedValue.Text) <= maxBleedDepth Then

                applyBleedButton.IsEnabled = True

                bleedValue.BorderBrush = System.Windows.Media.Brushes.DarkGray

                bleedValue.Foreground = System.Windows.Media.Brushes.Black


                bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16)


            Else

                applyBleedButton.IsEnabled = False

                bleedValue.BorderBrush = System.Windows.Media.Brushes.Red
                bleedValue.Foreground = System.Windows.Media.Brushes.Red


                bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & minBleedDepth & " " & currentUnitCode & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & maxBleedDepth & " " & currentUnitCode
            End If


        Else


            applyBleedButton.IsEnabled = False

            bleedValue.BorderBrush = System.Windows.Media.Brushes.Red
            bleedValue.Foreground = System.Windows.Media.Brushes.Red

            bleedValue.ToolTip = Prep_and_Stretch_Tooltip(16) & System.Environment.NewLine & Prep_and_Stretch_Tooltip(20) & " " & minBleedDepth & " " & currentUnitCode & System.Environment.NewLine & Prep_and_Stretch_Tooltip(21) & " " & maxBleedDepth & " " & currentUnitCode

        End If



    End Sub


    ''' <summary>
    ''' Builds a mirrored margin stretchAmount pixels deep. For each side and corner it masks a
    ''' strip or square of that depth on the background, copies it into a new named layer and flips
    ''' it: horizontally for the sides, vertically for top and bottom, both ways for corners. The
    ''' canvas then grows by twice the depth in each direction and each edge layer is moved into the
    ''' margin. With 150 px, 3000 × 2000 becomes 3300 × 2300.
    ''' </summary>
    Public Function StretchMirror(ByVal stretchAmount As Integer)

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()

        ' SelectAll followed by a smaller width leaves a stretchAmount-wide mask along the left
        ' edge.
        CorelPP.ActiveDocument.Mask.SizeWidth = stretchAmount
        CorelPP.ActiveDocument.Background.Copy()
        ' Each paste creates a new active layer, which the next lines name and flip. Every later
        ' section starts by activating the background again.
        CorelPP.ActiveDocument.Layers.Paste()

        CorelPP.ActiveLayer.Name = "Left"
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipHorizontal)


        '________________________________________________________________________________________________________________________________________
        'right

        CorelPP.ActiveDocument.Background.Activate()

        CorelPP.ActiveDocument.Mask.SelectAll()

        CorelPP.ActiveDocument.Mask.SizeWidth = stretchAmount

        ' Moves the strip to the right edge: 3000 - 150 = 2850.
        CorelPP.ActiveDocument.Mask.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount

        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()

        CorelPP.ActiveLayer.Name = "Right"
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipHorizontal)


        'bottom
        '________________________________________________________________________________________________________________________________________

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight = stretchAmount
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Bottom"
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipVertical)


        '________________________________________________________________________________________________________________________________________
        'top
        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight = stretchAmount
        CorelPP.ActiveDocument.Mask.PositionY = 0
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Top"
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipVertical)
        CorelPP.ActiveLayer.PositionY = 0
        '________________________________________________________________________________________________________________________________________
        'top left

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight = stretchAmount
        CorelPP.ActiveDocument.Mask.SizeWidth = stretchAmount
        CorelPP.ActiveDocument.Mask.PositionY = 0
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Top left"
        ' Corner squares are flipped on both axes, so each mirrors the image diagonally outward.
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipBoth)


        '________________________________________________________________________________________________________________________________________
        'top right

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight = stretchAmount
        CorelPP.ActiveDocument.Mask.SizeWidth = stretchAmount
        CorelPP.ActiveDocument.Mask.PositionY = 0
        CorelPP.ActiveDocument.Mask.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount

        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Top right"
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipBoth)


        '________________________________________________________________________________________________________________________________________
        'bottom left

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight = stretchAmount
        CorelPP.ActiveDocument.Mask.SizeWidth = stretchAmount
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Bottom left"

        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipBoth)


        '________________________________________________________________________________________________________________________________________
        'bottom right
        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight = stretchAmount
        CorelPP.ActiveDocument.Mask.SizeWidth = stretchAmount
        CorelPP.ActiveDocument.Mask.PositionY = 10
        CorelPP.ActiveDocument.Mask.PositionX = 10

        CorelPP.ActiveDocument.Mask.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount
        CorelPP.ActiveDocument.Mask.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Name = "Bottom right"
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipBoth)


        '________________________________________________________________________________________________________________________________________
        '________________________________________________________________________________________________________________________________________
        CorelPP.ActiveDocument.Background.ConvertToLayer()

        ' PaperSize takes the new width and height plus offsets of stretchAmount and
        ' -stretchAmount. After the call, SizeWidth and SizeHeight return the enlarged size, which
        ' the positions below are based on.
        CorelPP.ActiveDocument.PaperSize(stretchAmount * 2 + CorelPP.ActiveDocument.SizeWidth, CorelPP.ActiveDocument.SizeHeight + stretchAmount * 2, stretchAmount, -stretchAmount)

        ' The former background is still the active layer. It is named and tagged so that
        ' ClearStretch can later restore the canvas from it.
        CorelPP.ActiveLayer.Name = Prep_and_Stretch_Objects(0)
        CorelPP.ActiveLayer.URLComment = "ThisisTheOriginal"
        CorelPP.ActiveDocument.Mask.Delete()

        ' Layers are looked up by the English names given above, so those names must stay
        ' unchanged. Moving them places each piece in its margin, for example Right at 3300 - 150
        ' = 3150 and Bottom at 2300 - 150 = 2150.
        CorelPP.ActiveDocument.Layers("Top").Activate()
        CorelPP.ActiveDocument.Layers.Selection.PositionY = 0
        CorelPP.ActiveDocument.Layers("Bottom").Activate()

        CorelPP.ActiveDocument.Layers.Selection.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount
        CorelPP.ActiveDocument.Layers("Left").Activate()

        CorelPP.ActiveDocument.Layers.Selection.PositionX = 0
        CorelPP.ActiveDocument.Layers("Right").Activate()

        CorelPP.ActiveDocument.Layers.Selection.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount
        CorelPP.ActiveDocument.Layers("Top left").Activate()

        CorelPP.ActiveDocument.Layers.Selection.PositionX = 0
        CorelPP.ActiveDocument.Layers.Selection.PositionY = 0
        CorelPP.ActiveDocument.Layers("Top right").Activate()

        CorelPP.ActiveDocument.Layers.Selection.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount
        CorelPP.ActiveDocument.Layers.Selection.PositionY = 0
        CorelPP.ActiveDocument.Layers("Bottom left").Activate()

        CorelPP.ActiveDocument.Layers.Selection.PositionX = 0
        CorelPP.ActiveDocument.Layers.Selection.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount
        CorelPP.ActiveDocument.Layers("Bottom right").Activate()

        CorelPP.ActiveDocument.Layers.Selection.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount
        CorelPP.ActiveDocument.Layers.Selection.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount

        Return 0

    End Function


    ''' <summary>
    ''' Builds a stretched margin with the same layer steps as StretchMirror. Each side strip and
    ''' corner is only 5 pixels deep, and is scaled up to stretchAmount before being placed. The
    ''' factor stretchAmount / 5 is passed for the depth axis: 150 px gives 30, so a 5-pixel strip
    ''' covers the 150-pixel margin. The other axis of each side strip keeps factor 1.
    ''' </summary>
    Public Function StretchBleed(ByVal stretchAmount As Integer)

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        ' A fixed 5-pixel strip at the left edge; the final depth comes from the scaling further
        ' down.
        CorelPP.ActiveDocument.Mask.SizeWidth = 5

        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()

        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipHorizontal)
        CorelPP.ActiveLayer.Name = "Left"

        '________________________________________________________________________________________________________________________________________
        'right

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeWidth = 5
        CorelPP.ActiveDocument.Mask.PositionX = CorelPP.ActiveDocument.SizeWidth - 5
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipHorizontal)
        CorelPP.ActiveLayer.Name = "Right"

        '________________________________________________________________________________________________________________________________________
        'bottom
        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight = 5
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipVertical)
        CorelPP.ActiveLayer.Name = "Bottom"
        '________________________________________________________________________________________________________________________________________
        'top
        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight = 5
        CorelPP.ActiveDocument.Mask.PositionY = 0
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipVertical)
        CorelPP.ActiveLayer.Name = "Top"
        '________________________________________________________________________________________________________________________________________
        'top left

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight = 5
        CorelPP.ActiveDocument.Mask.SizeWidth = 5
        CorelPP.ActiveDocument.Mask.PositionY = 0
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipBoth)
        CorelPP.ActiveLayer.Name = "Top left"
        '________________________________________________________________________________________________________________________________________
        'top right

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight = 5
        CorelPP.ActiveDocument.Mask.SizeWidth = 5
        CorelPP.ActiveDocument.Mask.PositionY = 0
        CorelPP.ActiveDocument.Mask.PositionX = CorelPP.ActiveDocument.SizeWidth - 5
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipBoth)
        CorelPP.ActiveLayer.Name = "Top right"

        '________________________________________________________________________________________________________________________________________
        'bottom left

        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight = 5
        CorelPP.ActiveDocument.Mask.SizeWidth = 5

        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipBoth)
        CorelPP.ActiveLayer.Name = "Bottom left"
        '________________________________________________________________________________________________________________________________________
        'bottom right
        CorelPP.ActiveDocument.Background.Activate()
        CorelPP.ActiveDocument.Mask.SelectAll()
        CorelPP.ActiveDocument.Mask.SizeHeight = 5
        CorelPP.ActiveDocument.Mask.SizeWidth = 5
        CorelPP.ActiveDocument.Mask.PositionY = 10
        CorelPP.ActiveDocument.Mask.PositionX = 10

        CorelPP.ActiveDocument.Mask.PositionY = CorelPP.ActiveDocument.SizeHeight - 5
        CorelPP.ActiveDocument.Mask.PositionX = CorelPP.ActiveDocument.SizeWidth - 5
        CorelPP.ActiveDocument.Background.Copy()
        CorelPP.ActiveDocument.Layers.Paste()
        CorelPP.ActiveLayer.Flip(Corel.Interop.PHOTOPAINT.cdrFlipAxes.cdrFlipBoth)
        CorelPP.ActiveLayer.Name = "Bottom right"
        '________________________________________________________________________________________________________________________________________
        CorelPP.ActiveDocument.Background.ConvertToLayer()
        ' The canvas grows exactly as in StretchMirror, and the former background gets the same
        ' name and tag.
        CorelPP.ActiveDocument.PaperSize(stretchAmount * 2 + CorelPP.ActiveDocument.SizeWidth, CorelPP.ActiveDocument.SizeHeight + stretchAmount * 2, stretchAmount, -stretchAmount)
        CorelPP.ActiveLayer.Name = Prep_and_Stretch_Objects(0)
        CorelPP.ActiveLayer.URLComment = "ThisisTheOriginal"
        CorelPP.ActiveDocument.Mask.Delete()

        CorelPP.ActiveDocument.Layers("Top").Activate()

        ' The last two arguments are 1 along the strip and stretchAmount / 5 across it. VB's /
        ' gives a fractional factor, so 162 px gives 32.4.
        CorelPP.ActiveDocument.Layers.Selection.Stretch(1, CorelPP.ActiveDocument.SizeHeight / 2, 1, stretchAmount / 5)
        CorelPP.ActiveDocument.Layers.Selection.PositionY = 0
        CorelPP.ActiveDocument.Layers("Bottom").Activate()

        CorelPP.ActiveDocument.Layers.Selection.Stretch(1, CorelPP.ActiveDocument.SizeHeight / 2, 1, stretchAmount / 5)
        CorelPP.ActiveDocument.Layers.Selection.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount
        CorelPP.ActiveDocument.Layers("Left").Activate()

        CorelPP.ActiveDocument.Layers.Selection.Stretch(1, 1, stretchAmount / 5, 1)
        CorelPP.ActiveDocument.Layers.Selection.PositionX = 0
        CorelPP.ActiveDocument.Layers("Right").Activate()

        CorelPP.ActiveDocument.Layers.Selection.Stretch(CorelPP.ActiveDocument.SizeWidth / 2, 1, stretchAmount / 5, 1)
        CorelPP.ActiveDocument.Layers.Selection.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount
        CorelPP.ActiveDocument.Layers("Top left").Activate()

        ' Corners are scaled by stretchAmount / 5 in both directions, giving a square of the
        ' margin depth.
        CorelPP.ActiveDocument.Layers.Selection.Stretch(CorelPP.ActiveDocument.SizeWidth / 2, CorelPP.ActiveDocument.SizeHeight / 2, stretchAmount / 5, stretchAmount / 5)
        CorelPP.ActiveDocument.Layers.Selection.PositionX = 0
        CorelPP.ActiveDocument.Layers.Selection.PositionY = 0
        CorelPP.ActiveDocument.Layers("Top right").Activate()

        CorelPP.ActiveDocument.Layers.Selection.Stretch(CorelPP.ActiveDocument.SizeWidth / 2, CorelPP.ActiveDocument.SizeHeight / 2, stretchAmount / 5, stretchAmount / 5)
        CorelPP.ActiveDocument.Layers.Selection.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount
        CorelPP.ActiveDocument.Layers.Selection.PositionY = 0
        CorelPP.ActiveDocument.Layers("Bottom left").Activate()

        CorelPP.ActiveDocument.Layers.Selection.Stretch(CorelPP.ActiveDocument.SizeWidth / 2, CorelPP.ActiveDocument.SizeHeight / 2, stretchAmount / 5, stretchAmount / 5)
        CorelPP.ActiveDocument.Layers.Selection.PositionX = 0
        CorelPP.ActiveDocument.Layers.Selection.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount
        CorelPP.ActiveDocument.Layers("Bottom right").Activate()

        CorelPP.ActiveDocument.Layers.Selection.Stretch(CorelPP.ActiveDocument.SizeWidth / 2, CorelPP.ActiveDocument.SizeHeight / 2, stretchAmount / 5, stretchAmount / 5)
        CorelPP.ActiveDocument.Layers.Selection.PositionX = CorelPP.ActiveDocument.SizeWidth - stretchAmount
        CorelPP.ActiveDocument.Layers.Selection.PositionY = CorelPP.ActiveDocument.SizeHeight - stretchAmount
        Return "done"
    End Function

    ''' <summary>
    ''' Selects the bleed style. Its button is disabled to mark the choice, and focus returns to the
    ''' depth box so Enter can apply.
    ''' </summary>
    Private Sub StretchTypeBleed_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles StretchTypeBleed.Click
        StretchTypeBleed.IsEnabled = False
        StretchTypeMirror.IsEnabled = True
        StertchTypeOn = "BleedOption"
        bleedValue.Focus()
    End Sub

    ''' <summary>
    ''' Selects the mirror style the same way and returns focus to the depth box.
    ''' </summary>
    Private Sub StretchTypeMirror_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles StretchTypeMirror.Click
        StretchTypeBleed.IsEnabled = True
        StretchTypeMirror.IsEnabled = False
        StertchTypeOn = "MirrorOption"
        bleedValue.Focus()
    End Sub

    ''' <summary>
    ''' Select-all on focus, so a newly typed depth replaces the old one.
    ''' </summary>
    Private Sub bleedValue_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles bleedValue.GotFocus
        bleedValue.SelectAll()
    End Sub

    Private Sub StretchTypeBleed_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles StretchTypeBleed.GotFocus
        StretchTypeBleed.Background = System.Windows.Media.Brushes.LightBlue

    End Sub

    Private Sub StretchTypeBleed_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles StretchTypeBleed.LostFocus
        StretchTypeBleed.Background = originalBackgroundColor

    End Sub

    Private Sub StretchTypeMirror_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles StretchTypeMirror.GotFocus
        StretchTypeMirror.Background = System.Windows.Media.Brushes.LightBlue

    End Sub

    Private Sub StretchTypeMirror_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles StretchTypeMirror.LostFocus
        StretchTypeMirror.Background = originalBackgroundColor

    End Sub

    Private Sub clearlBleedButton_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles clearlBleedButton.GotFocus
        clearlBleedButton.Background = System.Windows.Media.Brushes.LightBlue

    End Sub

    Private Sub clearlBleedButton_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles clearlBleedButton.LostFocus
        clearlBleedButton.Background = originalBackgroundColor

    End Sub

    Private Sub applyBleedButton_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles applyBleedButton.GotFocus
        applyBleedButton.Background = System.Windows.Media.Brushes.LightBlue

    End Sub

    ''' <summary>
    ''' Like the other action buttons, apply restores originalBackgroundButtonColor instead of
    ''' originalBackgroundColor.
    ''' </summary>
    Private Sub applyBleedButton_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles applyBleedButton.LostFocus
        applyBleedButton.Background = originalBackgroundButtonColor

    End Sub

#End Region

End Class
