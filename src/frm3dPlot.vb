' Draws a rotatable wireframe 3D surface of one engine table in a borderless window, and remembers
' the view for each table type in frmGlobal. The constructor fixes the table type and labels, and
' Load sizes the point arrays, restores the saved view and calls DrawSurface. DrawSurface rebuilds
' the rotation, fills xData/yData/zData, computes every point's Coord, then rotates and shifts
' them into Trans. Paint only reads Trans, so any change to data, zoom or angles must go through
' DrawSurface before Refresh. Keys, menus and mouse drags change the view state or the window
' position, and window placement is kept in saveWindow under WindowNumber.
Option Explicit On
Option Infer Off

Imports System.Drawing.Drawing2D


Public Class frm3dPlot
    Const InitialHeigthWidth As Integer = 400
    ''' <summary>
    ''' Each zoom step multiplies or divides zoomAxis by 1.1, so three steps in from 1 give 1.331
    ''' and make the drawn surface that much larger without resizing the form.
    ''' </summary>
    Const ZoomAxisFactor As Double = 1.1
    ''' <summary>
    ''' The form side is 400 times zoomFrame, so one Page Down step from 1 gives a 420 pixel window
    ''' and one Page Up step gives about 381.
    ''' </summary>
    Const ZoomFrameFactor As Double = 1.05

    Dim zoomAxis As Single              'the zoom factor of the plot
    Dim zoomFrame As Single             'the zoom of the frame
    ''' <summary>
    ''' Index into saveWindow, set by setupLables from the table type (5, 6, 28, 29 or 57);
    ''' SetupWindow, SaveFormPosition and FormClosing all depend on it being set first.
    ''' </summary>
    Dim WindowNumber As Integer         'which window is this 3d image?

    ''' <summary>
    ''' Both arrays hold four entries, allocated in Load. Coord is the scaled grid position before
    ''' rotation, and Trans is the rotated, screen-shifted position that Paint reads; only Trans(0)
    ''' and Trans(1) reach the screen.
    ''' </summary>
    Private Structure Point3D
        Dim Coord() As Single           'four coordinants: x, y, z, scale
        Dim Trans() As Single           'x, y, z, scale after transformation for perspective
    End Structure

    ''' <summary>
    ''' Reused for every boundary; drawBoundry resets it before adding the new outline.
    ''' </summary>
    Dim mypath As New System.Drawing.Drawing2D.GraphicsPath

    ''' <summary>
    ''' Load sets iMax and jMax from rpmPoints and loadPoints to size Points, and LoadTheData then
    ''' overwrites them with the data bounds. Every loop indexes Points up to them, so the data
    ''' bounds must not exceed the Points bounds.
    ''' </summary>
    Dim iMax As UInt16                  'max point in i direction
    Dim jMax As UInt16                  'max point in j direction
    ''' <summary>
    ''' The middle grid point with z forced to 0. After rotation, its Trans decides how far the
    ''' whole image is shifted to sit in the window.
    ''' </summary>
    Dim centerPoint As Point3D          'the center of the data set - tends to be the focus of view
    'the axes units are not in data units, but are a representitive value - for example,
    'the x axis shows RPMs, but the value is the graph frame, not the rpm value
    Dim Axes(5) As Point3D              'four corners of the base, unit vector in z direction
    ''' <summary>
    ''' Indexed (i, j) with i along xData and j along yData; the dimensions are fixed in Load.
    ''' </summary>
    Dim Points(,) As Point3D            'the data points

    'need to know the offset from the center of the screen for the centerpoint, so it can be placed
    'at the center of the screen.  A big deal anytime a translation is involved
    Dim xTranslation As Single
    ''' <summary>
    ''' Half the client width and height, subtracted from every Coord, so the grid origin starts
    ''' half a window up and left of the rotation origin.
    ''' </summary>
    Dim yTranslation As Single
    Dim zTranslation As Single

    ''' <summary>
    ''' The arrow keys change these by 5 degrees (about 0.0873 radians) per press, with no wrapping,
    ''' and Deactivate stores them in frmGlobal as Single.
    ''' </summary>
    Dim xRotationAngle As Double        'the angle in radians
    Dim yRotationAngle As Double
    Dim zRotationAngle As Double

    ''' <summary>
    ''' Rebuilt by ComputeRotationMatrix on every DrawSurface from the current angles.
    ''' </summary>
    Dim rotationMatrix(3, 3) As Double
    Dim translationMatrix(3, 3) As Double

    ''' <summary>
    ''' Pixels per data unit: 0.75 of the client width or height over the x or y range, and 0.5 of
    ''' the height over the z range, each multiplied by zoomAxis.
    ''' </summary>
    Dim xScale As Single                'scale factor to draw the unit
    Dim yScale As Single
    Dim zScale As Single

    ''' <summary>
    ''' Recomputed by LoadTheData on every redraw, so the values preset in Load do not survive the
    ''' first DrawSurface.
    ''' </summary>
    Dim xMin As Single                  'the actual x value of the origin
    Dim xMax As Single
    Dim yMax As Single
    Dim yMin As Single
    Dim zMax As Single
    Dim zMin As Single                  'also the actual data min value

    Dim mouseDownFlag As Boolean        'only used to test zooms
    Dim distanceToCenter As Single      'point in center of frame

    ''' <summary>
    ''' Set once in the constructor. It chooses the data source, the labels, the saved-view slot and
    ''' which markers Paint draws.
    ''' </summary>
    Dim dataTypeFlag As Byte

    ''' <summary>
    ''' While set by MouseDown, MouseMove drags the borderless form; pointClicked is the grab point
    ''' used to compute the new location.
    ''' </summary>
    Dim frmMoveFlag As Boolean
    Dim pointClicked As Drawing.Point

    Dim lookupRpm1Save As Byte
    Dim lookupRpm2Save As Byte
    Dim lookupLoad1Save As Byte
    Dim lookupLoad2Save As Byte

    ''' <summary>
    ''' xData holds one value per i, yData one per j, and zData(i, j) the surface height.
    ''' LoadTheData redimensions all three on each redraw.
    ''' </summary>
    Dim xData() As Single
    Dim yData() As Single
    Dim zData(,) As Single
    ''' <summary>
    ''' Toggled from the menu. When set, types 1 to 4 draw their grid in dark orange, and the
    ''' ignition table also gets a colored dot at each cell.
    ''' </summary>
    Dim showMarkerColorsFlag As Boolean

    ''' <summary>
    ''' Writes a 4x4 identity into M. M must have bounds of at least 3 in both dimensions, and only
    ''' entries 0 to 3 are touched.
    ''' </summary>
    Public Sub MakeIdentity(ByRef M(,) As Double)
        Dim i As Byte
        Dim j As Byte

        For i = 0 To 3
            For j = 0 To 3
                If i = j Then
                    M(i, j) = 1.0
                Else
                    M(i, j) = 0.0
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' R = A times B, row by column, summed in a Single, so each entry keeps only Single precision.
    ''' R must be a different array from A and B, because ByVal still passes the array reference and
    ''' R is written while A and B are still being read.
    ''' </summary>
    Public Sub MatrixMatrixMult(ByRef R(,) As Double, ByVal A(,) As Double, ByVal B(,) As Double)
        Dim i As Byte
        Dim j As Byte
        Dim k As Byte
        Dim dm As Single

        For i = 0 To 3
            For j = 0 To 3
                dm = 0.0
                For k = 0 To 3
                    dm = dm + A(i, k) * B(k, j)
                Next
                R(i, j) = dm
            Next
        Next
    End Sub

    ''' <summary>
    ''' Multiplies the row vector Ppt by A, so Rpt(i) is the sum of Ppt(j)*A(j,i). It then divides
    ''' x, y and z by the resulting w, which is still held in dm after the last pass. With the
    ''' rotation matrices built here w stays 1 and the divide changes nothing; a zero w would give
    ''' infinities. Rpt must not be the same array as Ppt, since Rpt is written while Ppt is still
    ''' being read.
    ''' </summary>
    Public Sub VectorMatrixMult(ByRef Rpt() As Single, ByVal Ppt() As Single, ByVal A(,) As Double)
        Dim i As Byte
        Dim j As Byte
        Dim dm As Single

        For i = 0 To 3
            dm = 0.0
            For j = 0 To 3
                dm = dm + Ppt(j) * A(j, i)
            Next
            Rpt(i) = dm
        Next
        'normalize
        Rpt(0) = Rpt(0) / dm
        Rpt(1) = Rpt(1) / dm
        Rpt(2) = Rpt(2) / dm
        Rpt(3) = 1.0

    End Sub

    'generates the translation matrix
    Private Sub ComputeTranslationMatrix(ByRef matrix(,) As Double)
        ' Identity with the three translations placed in the last column.
        MakeIdentity(matrix)

        matrix(0, 3) = xTranslation
        matrix(1, 3) = yTranslation
        matrix(2, 3) = zTranslation
    End Sub

    ''' <summary>
    ''' Builds t = mx * my, where mx rotates about z (components 0 and 1) and my rotates about x
    ''' (components 1 and 2). Because points are row vectors multiplied on the left, each point is
    ''' spun about z first and then tilted about x. With a zero z angle, mx is the identity and t
    ''' equals my. Only the x and z angles feed this matrix.
    ''' </summary>
    Private Sub ComputeRotationMatrix(ByRef t(,) As Double)
        Dim mx(3, 3) As Double
        Dim my(3, 3) As Double

        MakeIdentity(mx)
        MakeIdentity(my)

        Dim ct As Double
        Dim st As Double

        ct = Math.Cos(zRotationAngle)   'do the z first, because that is what you see
        st = Math.Sin(zRotationAngle)
        mx(0, 0) = ct
        mx(1, 0) = st
        mx(0, 1) = -st
        mx(1, 1) = ct

        ct = Math.Cos(xRotationAngle)
        st = Math.Sin(xRotationAngle)
        my(1, 1) = ct
        my(2, 1) = st
        my(1, 2) = -st
        my(2, 2) = ct

        MatrixMatrixMult(t, mx, my)

    End Sub

    'this is the step by step method to display the surface
    Public Sub DrawSurface()
        'need to anchor the axes to the graph
        '1.  original work
        '2.  rotation to correct orientation
        '3.  translate to center of screen

        setupLables()
        ' The order matters. setupLables runs first because LoadTheData sizes the label anchors
        ' from Label2 and Label3. The rotation must exist before TransformTheData, and LoadTheData
        ' must resize the form and write Coord before the transform reads ClientRectangle and
        ' Coord. drawBoundry comes last so it outlines the final size. Nothing here repaints;
        ' callers call Refresh.
        ComputeRotationMatrix(rotationMatrix)
        LoadTheData()
        TransformTheData()
        drawBoundry()
    End Sub

    'this will setup the translation (offset) of the data
    'so that it is in the center of the screen
    'includes all adjustments for zoom
    Private Sub LoadTheData()
        Dim i As Byte
        Dim j As Byte

        Dim x As Single
        Dim y As Single
        Dim z As Single
        Dim r As Single

        ' Set to 0 for focus 46 and 1 for focus 47, and used to pick engineData.comp in the
        ' GRAPH_TYPE fill below.
        Dim compWindowNumber As Integer = -1    'used for engine.bin tables

        Select Case dataTypeFlag
            Case GRAPH_TYPE
                Select Case frmGlobal.windowWithFocus
                    Case 46 To 47
                        ' The comp array's second dimension becomes the x axis and its first the y
                        ' axis, so zData is the comp array transposed.
                        ReDim xData(UBound(frmGlobal.engineData.comp(0).array, 2))
                        ReDim yData(UBound(frmGlobal.engineData.comp(0).array, 1))
                        ReDim zData(UBound(frmGlobal.engineData.comp(0).array, 2), UBound(frmGlobal.engineData.comp(0).array, 1))
                        compWindowNumber = frmGlobal.windowWithFocus - 46

                End Select

            Case Else
                ReDim xData(CInt(RPM_INDEX_MAX))
                ReDim yData(CInt(LOAD_INDEX_MAX))
                ReDim zData(CInt(RPM_INDEX_MAX), CInt(LOAD_INDEX_MAX))

        End Select

        ' For GRAPH_TYPE with any window other than 46 or 47 the arrays were never dimensioned, so
        ' UBound throws and the catch falls back to a single zero point.
        Try
            ' UBound returns an Integer that is narrowed to UInt16. The loops below convert with
            ' CByte, so any bound above 255 would throw an overflow exception.
            iMax = UBound(xData)
            jMax = UBound(yData)
        Catch
            Debug.Print("No Graph")
            iMax = 0
            jMax = 0

            ReDim xData(0)
            ReDim yData(0)
            ReDim zData(0, 0)

            'so there is something to look at (an empty box), at least
            'would be a good idea to draw a grid and put some text in it
            '"no graph - or no data"
        End Try

        ' based on the type, decide what to do
        Select Case dataTypeFlag
            Case IGNITION_TYPE
                For i = 0 To CByte(iMax)
                    xData(i) = frmGlobal.arrayData.rpmArray(i)
                Next

                For j = 0 To CByte(jMax)
                    yData(j) = frmGlobal.arrayData.loadArray(j)
                Next
                For i = 0 To CByte(iMax)
                    For j = 0 To CByte(jMax)
                        ' The load index is flipped, so j = 0 reads the last load column: with a
                        ' LOAD_INDEX_MAX of 7, j = 0 reads column 7 and j = 7 reads column 0.
                        ' DrawCurrentSurface uses the same flip when it maps grid cells and live
                        ' lookups back to Points.
                        zData(i, j) = frmGlobal.arrayData.ignition.raw(i, CInt(frmGlobal.LOAD_INDEX_MAX - j))
                    Next
                Next
            ' For the lambda tables only the axis breakpoints are filled here, and zData keeps the
            ' zeros from its ReDim.
            Case LAMBDA_DESIRED_TYPE
                For i = 0 To CByte(iMax)
                    xData(i) = frmGlobal.arrayData.rpmArray(i)
                Next

                For j = 0 To CByte(jMax)
                    yData(j) = frmGlobal.arrayData.loadArray(j)
                Next

            Case LAMBDA_CORRECTION_TYPE
                For i = 0 To CByte(iMax)
                    xData(i) = frmGlobal.arrayData.rpmArray(i)
                Next

                For j = 0 To CByte(jMax)
                    yData(j) = frmGlobal.arrayData.loadArray(j)
                Next

            Case GRAPH_TYPE
                Select Case frmGlobal.windowWithFocus
                    Case 46, 47
                        For i = 0 To CByte(iMax)
                            For j = 0 To CByte(jMax)
                                ' The comp array is read as (row j, column i), which transposes it
                                ' into zData(i, j).
                                zData(i, j) = CSng(frmGlobal.engineData.comp(compWindowNumber).array(j, i))
                            Next
                        Next
                        For i = 0 To CByte(iMax)
                            ' For comp tables the axes are plain indexes, not physical units.
                            xData(i) = i
                        Next
                        For j = 0 To CByte(jMax)
                            ' The y values run backwards: with a jMax of 3, yData holds 3, 2, 1,
                            ' 0, so row 0 of the comp array sits at the far end of the y axis.
                            yData(j) = jMax - j 'value = index in the comp array, inverted
                        Next

                End Select
            Case Else
                ' Other types get no values here; only the single-point fallback is zeroed
                ' explicitly.
                If iMax = 0 Then
                    yData(0) = 0.0
                    xData(0) = 0.0
                    zData(0, 0) = 0.0
                End If
        End Select

        ' Resizing comes before anything reads ClientRectangle, so the translations and scales
        ' below use the new size.
        Height = CInt(400 * zoomFrame)
        Width = CInt(400 * zoomFrame)

        ' With a 400 pixel client area, both translations are 200.
        xTranslation = CSng(ClientRectangle.Width / 2)
        yTranslation = CSng(ClientRectangle.Height / 2)
        zTranslation = 0.0

        ' With no load axis only the first load row is kept, and jMax drops to 0. The loops below
        ' then treat the surface as a single line along x, and Paint skips the y axis.
        If frmGlobal.engineData.loadType = frmGlobal.LOAD_TYPE_NONE Then
            ReDim Preserve yData(0)         'only use the zero element
            jMax = CUShort(UBound(yData))   'adjust the value of jmax to equal one load point
        End If

        'find the max and min for each axis
        xMax = xData(0)
        xMin = xData(0)
        For i = 1 To CByte(iMax)
            x = xData(i)
            If x > xMax Then
                xMax = x
            End If
            If x < xMin Then
                xMin = 0        'all axes start at zero, so that the 3d scaling works
            End If
        Next

        yMax = yData(0)
        yMin = yData(0)
        For j = 1 To CByte(jMax)
            y = yData(j)
            If y > yMax Then
                yMax = y
            End If
            If y < yMin Then
                yMin = y
            End If
        Next

        ' z limits come only from rows 0 to jMax, so the rows dropped for the no-load case do not
        ' affect the scale.
        zMin = zData(0, 0)
        zMax = zData(0, 0)
        For i = 0 To CByte(iMax)
            For j = 0 To CByte(jMax)
                z = zData(i, j)
                If z > zMax Then
                    zMax = z
                End If
                If z < zMin Then
                    zMin = z
                End If
            Next
        Next

        'xScale and yScale are used to make the graph square for now
        r = xMax - xMin
        If r = 0.0 Then r = 1.0
        xScale = CSng(0.75 * ClientRectangle.Width / r)

        r = yMax - yMin
        If r = 0.0 Then r = 1.0
        yScale = CSng(0.75 * ClientRectangle.Height / r)


        ' A flat surface uses its own height as the range, so a table full of 20s gives r = 20; an
        ' all-zero table gives r = 1. With a 400 pixel client height and a z range of 40, zScale
        ' is 5, so the peak rises 200 pixels above the base.
        r = zMax - zMin
        If r = 0.0 Then
            If zMax = 0.0 Then
                r = 1.0
            Else
                r = zMax
            End If
        End If
        zScale = CSng(0.5 * ClientRectangle.Height / r)


        'now have to figure out the translations for the zooms
        'center of box is the origin
        xScale *= zoomAxis
        yScale *= zoomAxis
        zScale *= zoomAxis

        'locate the base of the axes, recording the approximate original location within the box
        Axes(0).Coord(0) = 0.0 - xTranslation
        Axes(0).Coord(1) = 0.0 - yTranslation
        Axes(0).Coord(2) = 0.0 - zTranslation
        Axes(0).Coord(3) = 1.0

        Axes(1).Coord(0) = (xMax - xMin) * xScale - xTranslation 'distance between min and max on screen coorrdinant
        Axes(1).Coord(1) = 0.0 - yTranslation
        Axes(1).Coord(2) = 0.0 - zTranslation
        Axes(1).Coord(3) = 1.0

        Axes(2).Coord(0) = 0.0 - xTranslation
        Axes(2).Coord(1) = (yMax - yMin) * yScale - yTranslation    'distance between min and max on screen coorrdinant
        Axes(2).Coord(2) = 0.0 - zTranslation
        Axes(2).Coord(3) = 1.0

        Axes(3).Coord(0) = 0.0 - xTranslation
        Axes(3).Coord(1) = 0.0 - yTranslation
        Axes(3).Coord(2) = 100.0 - zTranslation 'this is just a fake, arbitrary height until we have the data on the board to make a real one
        Axes(3).Coord(3) = 1.0

        'put the labels at the center of the box on the ends
        Axes(4).Coord(0) = CSng((Axes(0).Coord(0) + Axes(1).Coord(0)) / 2 - Label2.Width / 2)
        Axes(4).Coord(1) = CSng((Axes(0).Coord(1) + Axes(1).Coord(1)) / 2 - Label2.Height)
        Axes(4).Coord(2) = CSng((Axes(0).Coord(2) + Axes(1).Coord(2)) / 2)
        Axes(4).Coord(3) = CSng((Axes(0).Coord(3) + Axes(1).Coord(3)) / 2)

        Axes(5).Coord(0) = CSng((Axes(0).Coord(0) + Axes(2).Coord(0)) / 2 - Label3.Height) 'canot make it a string size unless we know what the string is
        Axes(5).Coord(1) = CSng((Axes(0).Coord(1) + Axes(2).Coord(1)) / 2 + Label3.Width / 2)
        Axes(5).Coord(2) = CSng((Axes(0).Coord(2) + Axes(2).Coord(2)) / 2)
        Axes(5).Coord(3) = CSng((Axes(0).Coord(3) + Axes(2).Coord(3)) / 2)


        'locate the base of the curve, recording the approximate original location within the box
        For i = 0 To CByte(iMax)
            For j = 0 To CByte(jMax)
                Points(i, j).Coord(0) = (xData(i) - xMin) * xScale - xTranslation
                Points(i, j).Coord(1) = (yData(j) - yMin) * yScale - yTranslation
                Points(i, j).Coord(2) = (zData(i, j) - zMin) * zScale
                Points(i, j).Coord(3) = 1.0
            Next
        Next

        'find center
        i = CByte(iMax \ 2)
        j = CByte(jMax \ 2)
        centerPoint.Coord(0) = Points(i, j).Coord(0)
        centerPoint.Coord(1) = Points(i, j).Coord(1)
        centerPoint.Coord(2) = 0.0       'center on the viewing plane
        centerPoint.Coord(3) = Points(i, j).Coord(3)

    End Sub

    'this does the actually transformation 
    Private Sub TransformTheData()
        Dim i As Byte
        Dim j As Byte

        ' The centre is rotated first because its rotated position decides the shift applied to
        ' everything else.
        VectorMatrixMult(centerPoint.Trans, centerPoint.Coord, rotationMatrix)

        '2.  translate to center of screen

        Dim x As Single
        Dim y As Single
        Dim z As Single

        ' These offsets move the rotated centre to the horizontal middle and 60 percent of the way
        ' down the client area: a 400 pixel height places it at y = 240.
        x = CSng((ClientRectangle.Width / 2) - centerPoint.Trans(0))
        y = CSng((ClientRectangle.Height * 0.6) - centerPoint.Trans(1))
        z = 0

        'center point will be mapped to the center of the screen by this transform...

        'now transform the points so that the center of gravity of the image below is located in the center of the screen

        'now transform the points so that the center of gravity of the image
        For i = 0 To CByte(iMax)
            For j = 0 To CByte(jMax)
                ' Every point gets the same rotation and shift as the centre, so the image keeps
                ' its shape and only moves.
                VectorMatrixMult(Points(i, j).Trans, Points(i, j).Coord, rotationMatrix)
                Points(i, j).Trans(0) += x
                Points(i, j).Trans(1) += y
                Points(i, j).Trans(2) += z
            Next
        Next

        'now transform the points so that the center of gravity of the image
        For i = 0 To CByte(UBound(Axes))
            VectorMatrixMult(Axes(i).Trans, Axes(i).Coord, rotationMatrix)
            Axes(i).Trans(0) += x
            Axes(i).Trans(1) += y
            Axes(i).Trans(2) += z
        Next
    End Sub


    'replaces default event so up and down arrow can be intercepted
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Handled keys return True, so the arrows and Page keys never reach child controls as
        ' navigation. Any other key goes to the base class and returns its result without a
        ' redraw. Up and Down tilt about x, Left and Right spin about z, plus and minus change
        ' zoomAxis, and Page Down or Page Up grow or shrink the frame, matching the menu shortcut
        ' texts set in Load.
        Dim intercepted As Boolean = True

        Select Case keyData And Keys.KeyCode
            Case Keys.Up
                xRotationAngle += 5 * 3.14159 / 180 ' radians
            Case Keys.Down
                xRotationAngle -= 5 * 3.14159 / 180
            Case Keys.Left
                zRotationAngle += 5 * 3.14159 / 180
            Case Keys.Right
                zRotationAngle -= 5 * 3.14159 / 180
            Case Keys.OemMinus, Keys.Subtract
                zoomAxis /= ZoomAxisFactor
            Case Keys.Oemplus, Keys.Add
                zoomAxis *= ZoomAxisFactor
            Case Keys.Next
                zoomFrame *= ZoomFrameFactor
            Case Keys.Prior
                zoomFrame /= ZoomFrameFactor
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)

        End Select

        DrawSurface()
        Me.Refresh()
        Return intercepted
    End Function


    ''' <summary>
    ''' The title turns white while the window is active and yellow while inactive.
    ''' </summary>
    Private Sub frm3dPlot_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        Label1.ForeColor = Color.White
        Me.BackColor = Color.Black
    End Sub

    Private Sub frm3dPlot_Deactivate(sender As Object, e As System.EventArgs) Handles Me.Deactivate
        Label1.ForeColor = Color.Yellow
        Me.BackColor = Color.Black

        ' Stores the view for this table type so the next window of the same type opens with it.
        ' Angles are narrowed to Single. GRAPH_TYPE does not store the marker flag, and Load always
        ' turns markers off for it.
        Select Case dataTypeFlag
            Case FUEL_TYPE
                frmGlobal.zoomAxisFuel = zoomAxis
                frmGlobal.zoomFrameFuel = zoomFrame
                frmGlobal.xRotationAngleFuel = CSng(xRotationAngle)
                frmGlobal.yRotationAngleFuel = CSng(yRotationAngle)
                frmGlobal.zRotationAngleFuel = CSng(zRotationAngle)
                frmGlobal.showMarkerFlagFuel = showMarkerColorsFlag
            Case IGNITION_TYPE
                frmGlobal.zoomAxisIgnition = zoomAxis
                frmGlobal.zoomFrameIgnition = zoomFrame
                frmGlobal.xRotationAngleIgnition = CSng(xRotationAngle)
                frmGlobal.yRotationAngleIgnition = CSng(yRotationAngle)
                frmGlobal.zRotationAngleIgnition = CSng(zRotationAngle)
                frmGlobal.showMarkerFlagIgnition = showMarkerColorsFlag
            Case LAMBDA_CORRECTION_TYPE
                frmGlobal.zoomAxisLambdaCorrection = zoomAxis
                frmGlobal.zoomFrameLambdaCorrection = zoomFrame
                frmGlobal.xRotationAngleLambdaCorrection = CSng(xRotationAngle)
                frmGlobal.yRotationAngleLambdaCorrection = CSng(yRotationAngle)
                frmGlobal.zRotationAngleLambdaCorrection = CSng(zRotationAngle)
                frmGlobal.showMarkerFlagLambdaCorrection = showMarkerColorsFlag
            Case LAMBDA_DESIRED_TYPE
                frmGlobal.zoomAxisLambdaDesired = zoomAxis
                frmGlobal.zoomFrameLambdaDesired = zoomFrame
                frmGlobal.xRotationAngleLambdaDesired = CSng(xRotationAngle)
                frmGlobal.yRotationAngleLambdaDesired = CSng(yRotationAngle)
                frmGlobal.zRotationAngleLambdaDesired = CSng(zRotationAngle)
                frmGlobal.showMarkerFlagLambdaDesired = showMarkerColorsFlag
            Case GRAPH_TYPE
                frmGlobal.zoomAxisGraph = zoomAxis
                frmGlobal.zoomFrameGraph = zoomFrame
                frmGlobal.xRotationAngleGraph = CSng(xRotationAngle)
                frmGlobal.yRotationAngleGraph = CSng(yRotationAngle)
                frmGlobal.zRotationAngleGraph = CSng(zRotationAngle)
            Case Else
                Debug.Print("Fix this")
        End Select
    End Sub

    'cut off the corners of the form
    Private Sub drawBoundry()
        ' Clips the window to a rounded outline. Each corner arc is drawn in a 45 pixel square,
        ' giving a 22.5 pixel radius, and GraphicsPath joins each segment to the next with a
        ' straight line. The outline is built from the form's Width and Height, and the new Region
        ' also clips everything painted afterwards.
        Dim cut As Integer
        Dim right As Integer
        Dim bottom As Integer

        cut = 45
        right = Me.Width
        bottom = Me.Height

        mypath.Reset()

        mypath.StartFigure()
        mypath.AddLine(cut, 0, right - cut, 0)          'top
        mypath.AddArc(right - cut, 0, cut, cut, -90, 90)                'top right corner
        mypath.AddLine(right, cut, right, bottom - cut)
        mypath.AddArc(right - cut, bottom - cut, cut, cut, 0, 90)       'br
        mypath.AddLine(right - cut, bottom, cut, bottom)
        mypath.AddArc(0, bottom - cut, cut, cut, 90, 90)                'bl
        mypath.AddLine(0, bottom - cut, 0, cut)
        mypath.AddArc(0, 0, cut, cut, 180, 90)                          'tl
        mypath.CloseFigure()

        Me.Region = New System.Drawing.Region(mypath)

    End Sub


    Private Sub frm3dPlot_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim j As Integer
        Dim a(4, 4) As Single

        ' Coord and Trans must exist before the first DrawSurface writes into them.
        ReDim centerPoint.Coord(3)
        ReDim centerPoint.Trans(3)

        For i = 0 To 5
            ReDim Axes(i).Coord(3)
            ReDim Axes(i).Trans(3)
        Next

        ' Now redimension the array of Points
        iMax = frmGlobal.arrayData.rpmPoints
        jMax = frmGlobal.arrayData.loadPoints

        ReDim Points(iMax, jMax)
        For i = 0 To iMax
            For j = 0 To jMax
                ReDim Points(i, j).Coord(3)
                ReDim Points(i, j).Trans(3)
            Next
        Next


        ' These only display shortcut text; ProcessCmdKey handles the actual keys.
        MenuZoomIn.ShortcutKeyDisplayString = "+"
        MenuZoomOut.ShortcutKeyDisplayString = "-"
        MenuDecreaseSize.ShortcutKeyDisplayString = "Page Up"
        MenuIncreaseSize.ShortcutKeyDisplayString = "Page Down"

        DoubleBuffered = True
        BackColor = Color.Black
        ForeColor = Color.White
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None

        Label2.Visible = False
        Label3.Visible = False

        Label1.ForeColor = Color.White
        Label2.ForeColor = Color.Green
        Label3.ForeColor = Color.Cyan
        Label4.ForeColor = Color.White

        ' The size is set again inside LoadTheData once the saved zoomFrame is known.
        Width = CInt(400 * zoomFrame)
        Height = CInt(400 * zoomFrame)

        'rear left corner
        xRotationAngle = 235 * 3.14159 / 180
        yRotationAngle = 0 * 3.14159 / 180
        zRotationAngle = -20 * 3.14159 / 180

        zoomAxis = 1
        zoomFrame = 1

        ' Restores the last view stored by Deactivate for this table type. Graph windows always
        ' start with markers off because Deactivate never stores a marker flag for them.
        Select Case dataTypeFlag
            Case FUEL_TYPE
                zoomAxis = frmGlobal.zoomAxisFuel
                zoomFrame = frmGlobal.zoomFrameFuel
                xRotationAngle = frmGlobal.xRotationAngleFuel
                yRotationAngle = frmGlobal.yRotationAngleFuel
                zRotationAngle = frmGlobal.zRotationAngleFuel
                showMarkerColorsFlag = frmGlobal.showMarkerFlagFuel
            Case IGNITION_TYPE
                zoomAxis = frmGlobal.zoomAxisIgnition
                zoomFrame = frmGlobal.zoomFrameIgnition
                xRotationAngle = frmGlobal.xRotationAngleIgnition
                yRotationAngle = frmGlobal.yRotationAngleIgnition
                zRotationAngle = frmGlobal.zRotationAngleIgnition
                showMarkerColorsFlag = frmGlobal.showMarkerFlagIgnition
            Case LAMBDA_CORRECTION_TYPE
                zoomAxis = frmGlobal.zoomAxisLambdaCorrection
                zoomFrame = frmGlobal.zoomFrameLambdaCorrection
                xRotationAngle = frmGlobal.xRotationAngleLambdaCorrection
                yRotationAngle = frmGlobal.yRotationAngleLambdaCorrection
                zRotationAngle = frmGlobal.zRotationAngleLambdaCorrection
                showMarkerColorsFlag = frmGlobal.showMarkerFlagLambdaCorrection
            Case LAMBDA_DESIRED_TYPE
                zoomAxis = frmGlobal.zoomAxisLambdaDesired
                zoomFrame = frmGlobal.zoomFrameLambdaDesired
                xRotationAngle = frmGlobal.xRotationAngleLambdaDesired
                yRotationAngle = frmGlobal.yRotationAngleLambdaDesired
                zRotationAngle = frmGlobal.zRotationAngleLambdaDesired
                showMarkerColorsFlag = frmGlobal.showMarkerFlagLambdaDesired
            Case GRAPH_TYPE
                zoomAxis = frmGlobal.zoomAxisGraph
                zoomFrame = frmGlobal.zoomFrameGraph
                xRotationAngle = frmGlobal.xRotationAngleGraph
                yRotationAngle = frmGlobal.yRotationAngleGraph
                zRotationAngle = frmGlobal.zRotationAngleGraph
                showMarkerColorsFlag = False
            Case Else
                Debug.Print("Fix this 1")
        End Select

        menuShowMarkers.Checked = showMarkerColorsFlag

        xMax = 500
        yMax = 500
        DoubleBuffered = True
        ' Runs during Load, so Trans is filled before the first Paint reads it.
        DrawSurface()

    End Sub

    ''' <summary>
    ''' Paints the current Trans positions only and recomputes nothing. It draws the grid, the
    ''' optional markers, the axes and rotated axis labels, then the red live-lookup cross and the
    ''' blue selected-cell ring. Pens are created on each paint and disposed at the end.
    ''' </summary>
    Private Sub DrawCurrentSurface(graph As Graphics)
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single
        Dim spinDirectionAngle As Single

        Dim redPen As New Pen(Color.Red, 3)
        Dim greenPen As New Pen(Color.Green, 2)
        Dim cyanPen As New Pen(Color.Cyan, 2)
        Dim bluePen As New Pen(Color.Blue, 3)
        Dim brush As Drawing.Brush

        Dim bluePens(1) As Drawing.Point

        Dim pen As Pen

        Dim i As Integer
        Dim j As Integer

        ' Grid colour: dark orange for types 1 to 4 with markers on, yellow otherwise.
        Select Case dataTypeFlag
            Case 1 To 4
                If showMarkerColorsFlag Then
                    pen = New Pen(Color.DarkOrange, 1)
                Else
                    pen = New Pen(Color.Yellow, 1)
                End If
            Case Else
                pen = New Pen(Color.Yellow, 1)
        End Select

        ' Lines run from each point to its neighbour at i - 1, then below to its neighbour at j -
        ' 1, forming the mesh. With iMax and jMax both 0, no lines are drawn.
        For i = 1 To iMax
            For j = 0 To jMax
                x1 = Points(i - 1, j).Trans(0)
                y1 = Points(i - 1, j).Trans(1)
                x2 = Points(i, j).Trans(0)
                y2 = Points(i, j).Trans(1)
                graph.DrawLine(pen, x1, y1, x2, y2)
            Next
        Next

        For i = 0 To iMax
            For j = 1 To jMax
                x1 = Points(i, j - 1).Trans(0)
                y1 = Points(i, j - 1).Trans(1)
                x2 = Points(i, j).Trans(0)
                y2 = Points(i, j).Trans(1)
                graph.DrawLine(pen, x1, y1, x2, y2)
            Next
        Next

        ' Used as the marker dot radius, and it grows with both zooms: zoomAxis 1.1 and zoomFrame
        ' 1.05 give 3 * 1.155, about 3.47 pixels.
        spinDirectionAngle = zoomAxis * zoomFrame * 3

        If showMarkerColorsFlag Then
            For i = 0 To iMax
                For j = 0 To jMax
                    x1 = Points(i, j).Trans(0)
                    y1 = Points(i, j).Trans(1)
                    Select Case dataTypeFlag
                        Case IGNITION_TYPE
                            ' Each dot takes its colour from the visible ignition grid cell, or
                            ' from the stored background colour when the grid is hidden. The load
                            ' index is flipped to match the order of zData.
                            If frmMain.frmIgnitionGrid.Visible = True Then
                                brush = New SolidBrush(frmMain.frmIgnitionGrid.Grid.Item(i, CInt(frmGlobal.LOAD_INDEX_MAX - j)).Style.BackColor)
                            Else
                                brush = New SolidBrush(frmGlobal.arrayData.ignition.backgroundColor(i, CInt(frmGlobal.LOAD_INDEX_MAX - j)))
                            End If
                            graph.FillEllipse(brush, x1 - spinDirectionAngle, y1 - spinDirectionAngle, 2 * spinDirectionAngle, 2 * spinDirectionAngle)
                            brush.Dispose()
                    End Select
                Next
            Next
        End If

        'this is the origin

        x1 = xTranslation - 10
        y1 = yTranslation - 10
        x2 = 20
        y2 = 20

        'x
        graph.DrawLine(greenPen, Axes(0).Trans(0), Axes(0).Trans(1), Axes(1).Trans(0), Axes(1).Trans(1))

        'y
        If frmGlobal.engineData.loadType <> frmGlobal.LOAD_TYPE_NONE Then
            graph.DrawLine(cyanPen, Axes(0).Trans(0), Axes(0).Trans(1), Axes(2).Trans(0), Axes(2).Trans(1))
        End If

        Dim X As Single
        Dim Y As Single
        Dim theta As Single

        ' theta is the on-screen direction of the x axis in degrees, from Atan2 of the axis
        ' vector. The graphics transform is moved to the anchor, rotated and drawn into, then
        ' undone in reverse order so later drawing is unaffected.
        X = Axes(4).Trans(0)
        Y = Axes(4).Trans(1)
        theta = CSng(Math.Atan2(Axes(1).Trans(1) - Axes(0).Trans(1), Axes(1).Trans(0) - Axes(0).Trans(0)) * 180 / 3.14159)
        graph.TranslateTransform(X, Y)
        graph.RotateTransform(theta)
        graph.DrawString(Label2.Text, Label2.Font, Brushes.Green, 0, 0)
        graph.RotateTransform(-theta)
        graph.TranslateTransform(-X, -Y)

        X = Axes(5).Trans(0)
        Y = Axes(5).Trans(1)
        ' The y label uses the direction from Axes(2) back toward Axes(0), the reverse of the
        ' drawn y axis.
        theta = CSng(Math.Atan2(Axes(0).Trans(1) - Axes(2).Trans(1), Axes(0).Trans(0) - Axes(2).Trans(0)) * 180 / 3.14159)
        graph.TranslateTransform(X, Y)
        graph.RotateTransform(theta)
        graph.DrawString(Label3.Text, Label3.Font, Brushes.Cyan, 0, 0)
        graph.RotateTransform(-theta)
        graph.TranslateTransform(-X, -Y)

        ' The hint label is centred 30 pixels above the bottom and the title 5 pixels below the
        ' top, measured with the paint surface so the centring matches the current fonts.
        Dim tmpSize As SizeF = graph.MeasureString(Label4.Text, Label4.Font)
        x1 = (Me.ClientRectangle.Width - tmpSize.Width) / 2
        y1 = Me.ClientRectangle.Height - 30
        Label4.Location = New Point(CInt(x1), CInt(y1))

        tmpSize = graph.MeasureString(Label1.Text, Label1.Font)
        x1 = (Me.ClientRectangle.Width - tmpSize.Width) / 2
        y1 = 5
        Label1.Location = New Point(CInt(x1), CInt(y1))


        'run blue dot around the data
        Select Case dataTypeFlag
            Case 1 To 4
                If frmGlobal.engineData.loadType <> frmGlobal.LOAD_TYPE_NONE Then

                    x1 = Points(frmGlobal.realTimeData.lookupRpm1, CInt(frmGlobal.LOAD_INDEX_MAX - frmGlobal.realTimeData.lookupLoad1)).Trans(0)
                    y1 = Points(frmGlobal.realTimeData.lookupRpm1, CInt(frmGlobal.LOAD_INDEX_MAX - frmGlobal.realTimeData.lookupLoad1)).Trans(1)
                    x2 = Points(frmGlobal.realTimeData.lookupRpm2, CInt(frmGlobal.LOAD_INDEX_MAX - frmGlobal.realTimeData.lookupLoad2)).Trans(0)
                    y2 = Points(frmGlobal.realTimeData.lookupRpm2, CInt(frmGlobal.LOAD_INDEX_MAX - frmGlobal.realTimeData.lookupLoad2)).Trans(1)
                    graph.DrawLine(redPen, x1, y1, x2, y2)

                    x1 = Points(frmGlobal.realTimeData.lookupRpm2, CInt(frmGlobal.LOAD_INDEX_MAX - frmGlobal.realTimeData.lookupLoad1)).Trans(0)
                    y1 = Points(frmGlobal.realTimeData.lookupRpm2, CInt(frmGlobal.LOAD_INDEX_MAX - frmGlobal.realTimeData.lookupLoad1)).Trans(1)
                    x2 = Points(frmGlobal.realTimeData.lookupRpm1, CInt(frmGlobal.LOAD_INDEX_MAX - frmGlobal.realTimeData.lookupLoad2)).Trans(0)
                    y2 = Points(frmGlobal.realTimeData.lookupRpm1, CInt(frmGlobal.LOAD_INDEX_MAX - frmGlobal.realTimeData.lookupLoad2)).Trans(1)
                    graph.DrawLine(redPen, x1, y1, x2, y2)

                Else

                    x1 = Points(frmGlobal.realTimeData.lookupRpm1, 0).Trans(0)
                    y1 = Points(frmGlobal.realTimeData.lookupRpm1, 0).Trans(1)
                    x2 = Points(frmGlobal.realTimeData.lookupRpm2, 0).Trans(0)
                    y2 = Points(frmGlobal.realTimeData.lookupRpm2, 0).Trans(1)
                    graph.DrawLine(redPen, x1, y1, x2, y2)

                End If
        End Select

        Select Case dataTypeFlag
            Case IGNITION_TYPE
                If frmMain.frmIgnitionGrid.Visible = True Then

                    'add a blue dot to the current selected pointer
                    Dim iMax As Integer
                    Dim selectedRow As Integer
                    Dim selectedColumn As Integer

                    iMax = frmMain.frmIgnitionGrid.Grid.GetCellCount(DataGridViewElementStates.Selected)
                    If iMax > 0 Then
                        selectedRow = CInt(frmGlobal.LOAD_INDEX_MAX - frmMain.frmIgnitionGrid.Grid.SelectedCells(0).RowIndex)
                        selectedColumn = frmMain.frmIgnitionGrid.Grid.SelectedCells(0).ColumnIndex
                        x1 = Points(selectedColumn, selectedRow).Trans(0)
                        y1 = Points(selectedColumn, selectedRow).Trans(1)
                        graph.DrawEllipse(bluePen, x1 - 5, y1 - 5, 10, 10)
                    End If
                End If
            Case GRAPH_TYPE

            Case Else
                Debug.Print("fix this")
        End Select

        redPen.Dispose()
        greenPen.Dispose()
        cyanPen.Dispose()
        bluePen.Dispose()
        pen.Dispose()
    End Sub

    ''' <summary>
    ''' Entry point for other windows after table data changes: it rebuilds every position, then
    ''' Refresh repaints at once.
    ''' </summary>
    Public Sub reDrawSurface()
        DrawSurface()
        Me.Refresh()
    End Sub

    Private Sub MenuClose_Click(sender As System.Object, e As System.EventArgs) Handles MenuClose.Click
        Me.Close()
    End Sub

    'zoom for the axis
    Private Sub MenuZoomIn_Click(sender As System.Object, e As System.EventArgs) Handles MenuZoomIn.Click
        ' The menu zoom items do the same as the plus, minus and Page keys in ProcessCmdKey.
        zoomAxis *= ZoomAxisFactor
        DrawSurface()
        Me.Refresh()
    End Sub

    Private Sub MenuZoomOut_Click(sender As System.Object, e As System.EventArgs) Handles MenuZoomOut.Click
        zoomAxis /= ZoomAxisFactor
        DrawSurface()
        Me.Refresh()
    End Sub

    'zoom for the screen
    Private Sub MenuIncreaseSize_Click(sender As System.Object, e As System.EventArgs) Handles MenuIncreaseSize.Click
        zoomFrame *= ZoomFrameFactor
        DrawSurface()
        Me.Refresh()
    End Sub

    Private Sub MenuDecreaseSize_Click(sender As System.Object, e As System.EventArgs) Handles MenuDecreaseSize.Click
        zoomFrame /= ZoomFrameFactor
        DrawSurface()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' dataTypeFlag must be set before setupLables so the labels and WindowNumber match the table
    ''' type.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()
        dataTypeFlag = typeFlag

        ' Add any initialization after the InitializeComponent() call.
        Label2.Font = New Font("Arial", CSng(fontSize10), FontStyle.Regular)
        Label3.Font = New Font("Arial", CSng(fontSize10), FontStyle.Regular)
        Label4.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Label1.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)

        ' DrawSurface calls setupLables again, because the GRAPH_TYPE texts depend on
        ' windowWithFocus at that moment.
        setupLables()

        frmMoveFlag = False

    End Sub

    Private Sub setupEmptyDisplay()
        ' The graph window's title label doubles as a help text, and its list depends on
        ' ignitionOnlyFlag.
        If dataTypeFlag = GRAPH_TYPE Then
            If frmGlobal.ignitionOnlyFlag = True Then
                Label1.Text = "This window plots 3D parameters" & vbCrLf &
                    "that are selected. These include:" & vbCrLf &
                    "Air Temperarure Compensation" & vbCrLf &
                    "Coolant Temperature Compensation" & vbCrLf &
                    "Traction Control"
            Else
                Label1.Text = "This window plots 3D parameters" & vbCrLf &
                    "that are selected. These include:" & vbCrLf &
                    "PWM Tables" & vbCrLf &
                    "Air Temp Compensation - Fuel" & vbCrLf &
                    "Air Temperarure Compensation - Ignition" & vbCrLf &
                    "Coolant Temperature Compensation - Fuel" & vbCrLf &
                    "Coolant Temperature Compensation - Ignition" & vbCrLf &
                    "Traction Control"
            End If
        End If

        ' Clears the axis and hint texts for the graph window. The next DrawSurface restores them
        ' through setupLables.
        If dataTypeFlag = GRAPH_TYPE Then
            Label2.Text = ""
            Label3.Text = ""
            Label4.Text = ""
        End If
    End Sub

    Sub setupLables()
        ' Each type sets the title, its saveWindow slot and the axis names; the ignition table
        ' blanks the y label when there is no load axis. DrawSurface calls this on every redraw,
        ' so an unknown type shows the message box again each time.
        Select Case dataTypeFlag
            Case FUEL_TYPE
                Label1.Font = New Font("Arial", CSng(fontSize12), FontStyle.Regular)
                Label1.Text = "Fuel Table"
                WindowNumber = 5
                Label2.Text = "RPM"
                Label3.Text = "Load"
                Label4.Text = "Arrow keys to rotate view." & vbCrLf &
                "Right click for options."
            Case IGNITION_TYPE
                Label1.Font = New Font("Arial", CSng(fontSize12), FontStyle.Regular)
                Label1.Text = "Ignition Table"
                WindowNumber = 6
                Label2.Text = "RPM"
                If frmGlobal.engineData.loadType <> frmGlobal.LOAD_TYPE_NONE Then
                    Label3.Text = "Load"
                Else
                    Label3.Text = ""
                End If

                Label4.Text = "Arrow keys to rotate view." & vbCrLf &
                "Right click for options."
            Case LAMBDA_CORRECTION_TYPE
                Label1.Font = New Font("Arial", CSng(fontSize12), FontStyle.Regular)
                Label1.Text = "Long Term Factor Table"
                WindowNumber = 29
                Label2.Text = "RPM"
                Label3.Text = "Load"
                Label4.Text = "Arrow keys to rotate view." & vbCrLf &
                "Right click for options."
            Case LAMBDA_DESIRED_TYPE
                Label1.Font = New Font("Arial", CSng(fontSize12), FontStyle.Regular)
                Label1.Text = "Target Lambda Table"
                WindowNumber = 28
                Label2.Text = "RPM"
                Label3.Text = "Load"
                Label4.Text = "Arrow keys to rotate view." & vbCrLf &
                "Right click for options."

            Case GRAPH_TYPE
                ' All GRAPH_TYPE windows share slot 57. A focus other than 46 or 47 leaves the
                ' labels as they were.
                WindowNumber = 57
                Select Case frmGlobal.windowWithFocus
                    Case 46
                        Label1.Font = New Font("Arial", CSng(fontSize12), FontStyle.Regular)
                        Label1.Text = "Air Temp Comp Ign"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf &
                    "Right click for options."
                    Case 47
                        Label1.Font = New Font("Arial", CSng(fontSize12), FontStyle.Regular)
                        Label1.Text = "Coolant Temp Comp Ign"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf &
                   "Right click for options."
                End Select

            Case Else
                MsgBox("unknown frm3dPlot type")
        End Select
    End Sub

    ''' <summary>
    ''' Debug helper that prints a 4x4 matrix one row per line with two decimals, followed by a
    ''' blank line.
    ''' </summary>
    Private Sub DumpMatrix(ByVal t(,) As Double)
        Dim i As Short
        Dim j As Short
        Dim s As String

        For i = 0 To 3
            s = " "
            For j = 0 To 3
                s = s & t(i, j).ToString("F2") & " "
            Next
            Debug.Print(s)
        Next
        Debug.Print(" ")
    End Sub

    ''' <summary>
    ''' Prints each component as a pair: the value before rotation, then the value after.
    ''' </summary>
    Private Sub DumpPoint(ByVal x As Point3D)
        Dim s As String

        s = " x " & x.Coord(0).ToString("F2") & " " & x.Trans(0).ToString("F2")
        Debug.Print(s)
        s = " y " & x.Coord(1).ToString("F2") & " " & x.Trans(1).ToString("F2")
        Debug.Print(s)
        s = " z " & x.Coord(2).ToString("F2") & " " & x.Trans(2).ToString("F2")
        Debug.Print(s)
        s = " s " & x.Coord(3).ToString("F2") & " " & x.Trans(3).ToString("F2")
        Debug.Print(s)
    End Sub

    Private Sub DumpText(ByVal tmpStr As String)
        Dim s As String

        s = tmpStr
        Debug.Print(s)
    End Sub

    Private Sub frm3dPlot_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' With no border, PointToScreen adds Left and Top back, so pointClicked ends up as the
        ' click position inside the form.
        frmMoveFlag = True
        pointClicked = (PointToScreen(New Point(e.X - Left, e.Y - Top)))
    End Sub

    Private Sub frm3dPlot_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim newPosition As Point
        If frmMoveFlag = True Then
            ' The new location is the current one plus how far the mouse has moved from the grab
            ' point: a click at (50, 60) followed by a move to (55, 58) shifts the form by 5 right
            ' and 2 up. Equal positions are skipped so an unchanged location is not reassigned.
            newPosition = (PointToScreen(New Point(e.X - pointClicked.X, e.Y - pointClicked.Y)))

            'don't draw if no move
            If (Me.Location.X = newPosition.X) And (Me.Location.Y = newPosition.Y) Then
            Else
                Me.Location = newPosition
            End If
        End If
    End Sub

    Private Sub frm3dPlot_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        frmMoveFlag = False
        ' Ending a drag stores the new position in saveWindow.
        SaveFormPosition()
    End Sub

    Private Sub frm3dPlot_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Only paints; changes to data or view must go through DrawSurface first or Paint shows
        ' stale Trans values.
        DrawCurrentSurface(e.Graphics)
    End Sub

    Public Sub SetupWindow()
        ' The saved top and left are applied only in the Normal state, and the saved window state
        ' is applied afterwards.
        Me.Visible = True
        saveWindow(WindowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(WindowNumber).top
            Me.Left = saveWindow(WindowNumber).left
        End If
        Me.WindowState = saveWindow(WindowNumber).windowState

        setupEmptyDisplay()
    End Sub

    Public Sub SaveFormPosition()
        ' Only the Normal state is stored, so minimized or maximized bounds never overwrite the
        ' saved placement.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(WindowNumber).top = Me.Top
            saveWindow(WindowNumber).left = Me.Left
            saveWindow(WindowNumber).width = Me.Width
            saveWindow(WindowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm3dPlot_ResizeEnd(sender As Object, e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
    End Sub

    Private Sub frm3dPlot_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a user close clears the open flag; other close reasons leave it as it was, while
        ' the window state is stored either way.
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(WindowNumber).open = False
        saveWindow(WindowNumber).windowState = CInt(Me.WindowState)

        ' When overrideDisposeFlag is set, closing only hides the form, so the same instance and
        ' its view survive and can be shown again through SetupWindow.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub


    Private Sub menuShoweMarkers_Click(sender As Object, e As EventArgs) Handles menuShowMarkers.Click
        ' Markers only affect painting, so Refresh is enough here and DrawSurface is not needed.
        showMarkerColorsFlag = Not showMarkerColorsFlag
        menuShowMarkers.Checked = showMarkerColorsFlag
        Me.Refresh()
    End Sub
End Class
