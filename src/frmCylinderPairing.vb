Public Class frmCylinderPairing

    Private setupFlag As Boolean = True

    ''' <summary>
    ''' The first index selects the cylinder column and the second the pairing row, whatever the
    ''' loop variables in this file are called.
    ''' </summary>
    Dim myCheckBox(7, 3) As CheckBox                ' 8 cylinders and 4 pairings
    ''' <summary>
    ''' Label 0 is the prompt, labels 1 to 4 head the pairing rows and labels 5 to 12 head cylinder
    ''' columns 1 to 8.
    ''' </summary>
    Dim myLabel(12) As Label


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' This must run while setupFlag is still True, because loading the stored states raises
        ' CheckedChanged.
        setupForm()

        ' Add any initialization after the InitializeComponent() call.
        setupFlag = False  ' set the form setup flag

        Me.Text = "Cylinder Pairing"

    End Sub

    ' ******************************************************************************************
    ' ***                 setupForm()                                                        ***
    ' ******************************************************************************************
    ' Description:
    ' Layout the form.
    ' ******************************************************************************************
    Private Sub setupForm()

        Dim myTop, myLeft, myVcenter As Integer

        ' put labels on the form and set their attributes
        For i = 0 To UBound(myLabel)

            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))     ' add the label control
            With myLabel(i)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize9, FontStyle.Regular)
            End With
        Next

        myLabel(0).Text = "Based on the TDC definitions, which cylinders are paired together?"
        myLabel(1).Text = "Pairing #1"
        myLabel(2).Text = "Pairing #2"
        myLabel(3).Text = "Pairing #3"
        myLabel(4).Text = "Pairing #4"

        For i = 5 To 12

            myLabel(i).TextAlign = ContentAlignment.MiddleCenter
            myLabel(i).Text = "Cylinder" & vbCrLf & "#" & CStr(i - 4)

        Next

        ' add checkbox controls
        For PairingIndex = 0 To UBound(myCheckBox, 1)

            For CylinderIndex = 0 To UBound(myCheckBox, 2)

                myCheckBox(PairingIndex, CylinderIndex) = New CheckBox
                Me.Controls.Add(myCheckBox(PairingIndex, CylinderIndex))     ' add the checkbox control
                With myCheckBox(PairingIndex, CylinderIndex)

                    .Text = ""
                    .Width = 20
                    ' The handler is attached before setupCylinderPairing sets the states, so
                    ' checking a box during loading also raises it.
                    AddHandler .CheckedChanged, AddressOf myCheckBoxCheckedChanged

                End With
            Next
        Next

        ' The first step is to set the location for all the labels and controls.  A horizontal spacing
        ' of 35 pixels is used because it is unlikely that the user will try clicking on two checkboxes
        ' with less than 35 pixels of horizonatal travel.

        ' position labels and controls
        myLabel(0).Location = New Point(10, 20) ' put the label in the upper left
        myCheckBox(0, 0).Location = New Point(100, 100)

        ' position the first vertical column of checkboxes
        For CylinderIndex = 1 To UBound(myCheckBox, 2)
            myCheckBox(0, CylinderIndex).Location = New Point(100, myCheckBox(0, CylinderIndex - 1).Bottom + 10)
        Next

        ' position the horizontal array of checkboxes
        For CylinderIndex = 0 To UBound(myCheckBox, 2)
            For PairingIndex = 1 To UBound(myCheckBox, 1)

                ' Each column sits 35 pixels right of the previous box's right edge, so with a
                ' width of 20 the columns are 100, 155, 210 and so on.
                myCheckBox(PairingIndex, CylinderIndex).Location = New Point(myCheckBox(PairingIndex - 1, CylinderIndex).Right + 35, myCheckBox(0, CylinderIndex).Top)

            Next

        Next

        ' reposition the labels to the left of the checkboxes
        For PairingIndex = 1 To 4

            myLabel(PairingIndex).Location = New Point(10, myCheckBox(0, PairingIndex - 1).Top + 3)

        Next


        myTop = myCheckBox(0, 0).Top - myLabel(5).Height - 10
        ' This offset centres each cylinder heading over its column.
        myLeft = CInt(myLabel(5).Width / 2 - 5)

        For PairingIndex = 5 To 12
            myLabel(PairingIndex).Location = New Point(myCheckBox(PairingIndex - 5, 0).Left - myLeft, myTop)
        Next

        ' setup the form with existing data
        setupCylinderPairing()

        ' disable the appropriate checkboxes
        myVcenter = CInt(frmGlobal.numberOfCoilsAndInjectors / 2)
        ' This loops over the four pairing rows. With 6 coils, CInt(6 / 2) = 3 rows show. CInt
        ' rounds halves to even, so 5 coils gives 2 rows and 7 coils gives 4.
        For PairingIndex = 0 To UBound(myCheckBox, 2)

            ' set the paring labels
            If PairingIndex < myVcenter Then

                myLabel(PairingIndex + 1).Visible = True
                myLabel(PairingIndex + 1).Tag = 1

            Else  ' disable the object

                myLabel(PairingIndex + 1).Visible = False
                myLabel(PairingIndex + 1).Tag = 0

            End If

        Next

        ' This loops over the eight cylinder columns, and a column shows only when its cylinder
        ' number is within the coil count.
        For CylinderIndex = 0 To UBound(myCheckBox, 1)

            ' set the cylinder labels
            If CylinderIndex < frmGlobal.numberOfCoilsAndInjectors Then

                myLabel(5 + CylinderIndex).Visible = True
                myLabel(5 + CylinderIndex).Tag = 1

            Else  ' disable the object

                myLabel(5 + CylinderIndex).Visible = False
                myLabel(5 + CylinderIndex).Tag = 0

            End If

        Next


        ' set the visibility of the checkboxes
        For PairingIndex = 0 To UBound(myCheckBox, 2)
            For CylinderIndex = 0 To UBound(myCheckBox, 1)

                ' A box shows only when both its row heading and its column heading are shown.
                If myLabel(PairingIndex + 1).Tag = 1 And myLabel(5 + CylinderIndex).Tag = 1 Then
                    ' show the checkbox because it is needed
                    myCheckBox(CylinderIndex, PairingIndex).Visible = True
                Else
                    ' hide the checkbox because it is not needed
                    myCheckBox(CylinderIndex, PairingIndex).Visible = False
                End If

            Next
        Next

    End Sub ' end of setupForm()


    Private Sub myCheckBoxCheckedChanged(sender As Object, e As EventArgs)

        computeCylinderPairing()

        ' write TCP/IP setup packet
        frmEthernet.WriteSetupBlock()

    End Sub


    Private Sub computeCylinderPairing()

        Dim tempByte As Byte

        ' Without this guard, the first box checked while loading would write zeros into the
        ' pairing bytes that have not been read yet.
        If setupFlag = False Then ' test form load complete flag

            ' compute the cylinder pairing
            For CylinderIndex = 0 To UBound(myCheckBox, 2)

                tempByte = 0

                For PairingIndex = 0 To UBound(myCheckBox, 1)

                    If myCheckBox(PairingIndex, CylinderIndex).Checked = True Then
                        ' Each column sets one bit. Cylinders 1 and 4 give 1 + 8 = 9, and all
                        ' eight give 255, which still fits a Byte. Hidden boxes still count.
                        tempByte = CByte(tempByte + 2 ^ (PairingIndex))
                    End If

                Next

                ' One byte is stored per pairing row, at indexes 0 to 3.
                frmGlobal.engineData.cylinderOrder(CylinderIndex) = tempByte

            Next

        End If

    End Sub

    ' ******************************************************************************************
    ' ***                 setupCylinderPairing()                                             ***
    ' ******************************************************************************************
    ' Description:
    ' The checkbox states are set from the stored cylinder pairing.
    ' ******************************************************************************************
    Private Sub setupCylinderPairing()

        Dim tempByte As Byte

        ' set the cylinder pairing checkbox states
        For CylinderIndex = 0 To UBound(myCheckBox, 2)

            tempByte = 0

            For PairingIndex = 0 To UBound(myCheckBox, 1)

                ' This is the mask for this column. Column 0 is 1 and column 7 is 128.
                tempByte = CByte(2 ^ (PairingIndex))

                ' and the cylinderOrder byte with currently pair state to see if it is set
                If (tempByte And frmGlobal.engineData.cylinderOrder(CylinderIndex)) <> 0 Then

                    ' checkbox should be checked
                    myCheckBox(PairingIndex, CylinderIndex).Checked = True

                Else

                    ' checkbox should be unchecked
                    myCheckBox(PairingIndex, CylinderIndex).Checked = False

                End If

            Next

        Next

    End Sub ' end of setupCylinderPairing()

End Class
