' Fills the diagnostic request area of Form1 from the service chosen in ComBox_Service_ID. The
' service ID and length byte go into text boxes, and message entries and descriptors go into the
' option text boxes and labels. The service's option list from data_layer becomes up to six
' drop-down lists plus a set of bit checkboxes. The controls are reached by position through the
' ArrayList fields, so their order in those lists must match the byte and option order used here.
' A message entry written as "%optionN" marks a byte whose value comes from ComboBoxN; when that
' list's selection changes, its handler finds the marker's position and passes the chosen value,
' in hex, to UDS_vFillOptionData.
Imports Microsoft.VisualBasic

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Object of Data Layer
    Private data_layer As UDS_Data_Layer

    'GUI arraylists
    Private UDS_Diag_Label As Collections.ArrayList
    ''' <summary>
    ''' Checkbox controls for bit options; position j is used for the j-th entry of a service's
    ''' option list, whatever that option's flag is.
    ''' </summary>
    Private UDS_Diag_CheckBox_Data As Collections.ArrayList
    ''' <summary>
    ''' Option byte text boxes indexed by byte position in the request: box i shows message entry i,
    ''' starting from position 0.
    ''' </summary>
    Private UDS_Diag_Option_Data As Collections.ArrayList
    ''' <summary>
    ''' The drop-down controls; this list is only used to clear and hide them, while filling goes
    ''' through ComboBox1 to ComboBox6 by name.
    ''' </summary>
    Private UDS_Diag_ComboBox_Data As Collections.ArrayList

    ''' <summary>
    ''' Runs when the user commits a choice. SelectedItem is read late-bound and must expose
    ''' DSD_Message and DSD_Descriptor as arrays, and DSD_Name.
    ''' </summary>
    Private Sub ComBox_Service_ID_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComBox_Service_ID.SelectionChangeCommitted
        Dim ByteFormat As String = ""
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim ii As Integer
        Dim jj As Integer
        Dim kk As Integer
        Dim x As Integer
        Dim ArrayServiceData As Collections.ArrayList
        Dim iMsg As Integer
        Dim iDesc As Integer

        Dim iService As Integer

        ' Reset the UDS diag form
        If ComBox_Service_ID.SelectedIndex = -1 Then
            ' Index -1 means nothing is selected: every drop-down and checkbox is emptied and
            ' hidden and the two header boxes are blanked, while labels and option byte texts keep
            ' their current text.
            For i = 0 To UDS_Diag_ComboBox_Data.Count - 1
                UDS_Diag_ComboBox_Data(i).Items.Clear()
                UDS_Diag_ComboBox_Data(i).Visible = False
            Next

            For i = 0 To UDS_Diag_CheckBox_Data.Count - 1
                UDS_Diag_CheckBox_Data(i).Text = ""
                UDS_Diag_CheckBox_Data(i).Visible = False
            Next

            TB_FormatByte.Text = ""
            TB_ServiceID.Text = ""

            'Fill the UDS diag form
        Else
            'Fill the Service ID byte in Hexa
            TB_ServiceID.Text = Hex(ComBox_Service_ID.SelectedValue.ToString)

            'Format byte
            ByteFormat = "00" + Hex(ComBox_Service_ID.SelectedItem.DSD_Message.Length + 1)

            'Fill the Format byte in Hexa
            TB_FormatByte.Text = Microsoft.VisualBasic.Right(ByteFormat, 2)

            'Put CheckBOx to false
            For ii = 0 To UDS_Diag_CheckBox_Data.Count - 1
                UDS_Diag_CheckBox_Data(ii).Checked = False
            Next

            'Clear all Option byte in the UDS diag form
            For jj = 0 To UDS_Diag_Option_Data.Count - 1
                UDS_Diag_Option_Data(jj).Text = ""
            Next

            'Fill Option byte with 00 in the UDS diag form
            For kk = 1 To Val("&H" & ByteFormat) - 2
                ' ByteFormat is "00" plus the hex of the entry count + 1, so 3 entries give "004":
                ' format byte "04", and bytes 1 to 2 set to "00"; 9 entries give "00A" and bytes 1
                ' to 8. Val reads the string as hex. Entry 0 is never filled here.
                UDS_Diag_Option_Data(kk).Text = "00"
            Next

            ' Erase label
            For j = 0 To UDS_Diag_Label.Count - 1
                UDS_Diag_Label(j).Text = ""
            Next

            ' Put the name of each UDS Service ID's byte 
            x = 0
            For iMsg = 0 To ComBox_Service_ID.SelectedItem.DSD_Message.Length - 1
                ' x advances for every entry, including skipped ones, so box x always matches
                ' entry x; a "%" entry keeps the "00" written above, or stays empty at position 0.
                ' Example: entries A, %option1, B put A in box 0 and B in box 2, and box 1 keeps
                ' "00".
                If Not ComBox_Service_ID.SelectedItem.DSD_Message(iMsg).StartsWith("%") Then
                    UDS_Diag_Option_Data(x).Text = ComBox_Service_ID.SelectedItem.DSD_Message(iMsg)
                End If
                x = x + 1
            Next

            ' Fill the label name of each UDS Service ID's byte 
            For iDesc = 0 To ComBox_Service_ID.SelectedItem.DSD_Descriptor.Length - 1
                ' Descriptors map one-to-one onto labels by index, so the descriptor array must
                ' not be longer than the label list.
                UDS_Diag_Label(iDesc).Text = ComBox_Service_ID.SelectedItem.DSD_Descriptor(iDesc)
            Next
            ' Clear UDS data checkbox and combobox
            For iService = 0 To data_layer.Get_Service_Data.Count - 1
                ' The selected item is matched by DSD_Name to its full record in the data layer.
                ' If several records share the name, each match clears the controls again, so only
                ' the last match's options remain.
                If data_layer.Get_Service_Data(iService).DSD_Name.Equals(ComBox_Service_ID.SelectedItem.DSD_Name.ToString) Then

                    ArrayServiceData = New Collections.ArrayList

                    ' Each match starts from hidden, empty drop-downs and checkboxes, so options
                    ' of the previously chosen service do not stay on screen.
                    For k = 0 To UDS_Diag_ComboBox_Data.Count - 1
                        UDS_Diag_ComboBox_Data(k).Items.Clear()
                        UDS_Diag_ComboBox_Data(k).Visible = False
                    Next

                    For k = 0 To UDS_Diag_CheckBox_Data.Count - 1
                        UDS_Diag_CheckBox_Data(k).Text = ""
                        UDS_Diag_CheckBox_Data(k).Visible = False
                    Next

                    Try
                        ArrayServiceData = data_layer.Get_Service_Data(iService).DSD_Options

                        For j = 0 To ArrayServiceData.Count - 1
                            ' DOD_Type true means the option is a value picked from a drop-down;
                            ' false means a single bit shown as a checkbox.
                            If ArrayServiceData(j).DOD_Type Then ' Combobox

                                ' DOD_Flag picks which drop-down receives the entry, and all
                                ' entries with the same flag become the choices of one list; flags
                                ' outside 1 to 6 add nothing.
                                Select Case CInt(ArrayServiceData(j).DOD_Flag)
                                    Case 1
                                        ComboBox1.Items.Add(ArrayServiceData(j))
                                        ComboBox1.DisplayMember = "DOD_Name"
                                        ComboBox1.ValueMember = "DOD_Value"
                                        ComboBox1.Visible = True
                                        ' After Items.Clear the index is -1, so setting 0 for the
                                        ' first added entry raises SelectedIndexChanged, and that
                                        ' handler writes the first entry's value into the request;
                                        ' later entries leave the index at 0.
                                        ComboBox1.SelectedIndex = 0
                                    Case 2
                                        ComboBox2.Items.Add(ArrayServiceData(j))
                                        ComboBox2.DisplayMember = "DOD_Name"
                                        ComboBox2.ValueMember = "DOD_Value"
                                        ComboBox2.Visible = True
                                        ComboBox2.SelectedIndex = 0
                                    Case 3
                                        ComboBox3.Items.Add(ArrayServiceData(j))
                                        ComboBox3.DisplayMember = "DOD_Name"
                                        ComboBox3.ValueMember = "DOD_Value"
                                        ComboBox3.Visible = True
                                        ComboBox3.SelectedIndex = 0
                                    Case 4
                                        ComboBox4.Items.Add(ArrayServiceData(j))
                                        ComboBox4.DisplayMember = "DOD_Name"
                                        ComboBox4.ValueMember = "DOD_Value"
                                        ComboBox4.Visible = True
                                        ComboBox4.SelectedIndex = 0
                                    Case 5
                                        ComboBox5.Items.Add(ArrayServiceData(j))
                                        ComboBox5.DisplayMember = "DOD_Name"
                                        ComboBox5.ValueMember = "DOD_Value"
                                        ComboBox5.Visible = True
                                        ComboBox5.SelectedIndex = 0
                                    Case 6
                                        ComboBox6.Items.Add(ArrayServiceData(j))
                                        ComboBox6.DisplayMember = "DOD_Name"
                                        ComboBox6.ValueMember = "DOD_Value"
                                        ComboBox6.Visible = True
                                        ComboBox6.SelectedIndex = 0
                                End Select
                            Else ' Checkbox
                                ' The caption is "D", the flag minus one, a dash and the name:
                                ' flag 3 with name X gives "D2-X". ByteFormat is reused here as a
                                ' scratch string.
                                ByteFormat = "D" + (ArrayServiceData(j).DOD_Flag - 1).ToString
                                ByteFormat = ByteFormat + ("-" + ArrayServiceData(j).DOD_Name)
                                ' The checkbox at list position j is used, not one chosen by flag,
                                ' so the list must hold at least as many checkboxes as the service
                                ' has options.
                                UDS_Diag_CheckBox_Data(j).Text = ByteFormat
                                UDS_Diag_CheckBox_Data(j).Visible = True

                                ' Option EE (Programming Access page)
                                gbEEDataAccess.Visible = False
                                ' Any checkbox option switches the display to the bit options
                                ' group and hides the EE data access group.
                                GB_OptionsBit.Visible = True
                            End If
                        Next

                    Catch ex As Exception
                        ' Any error ends option building with a message; controls already filled
                        ' stay visible.
                        Application.DoEvents()
                        ' DoEvents lets pending window messages, such as repaints of the controls
                        ' filled so far, run before the modal message box.
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Warning")
                    End Try

                End If

            Next    ' End Data Service ID 

        End If

    End Sub

    ''' <summary>
    ''' Finds the last message entry equal to "%option1"; with no match, index stays 0 and the value
    ''' goes to position 0. ComBox_Service_ID must have a selected item, since it is read without a
    ''' check.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Dim i As Integer
        Dim index As Integer
        Dim DL_Value As String = ""
        Dim ComboDlType As Integer = 0

        index = 0

        ' Search the option fix
        For i = 0 To ComBox_Service_ID.SelectedItem.DSD_Message.Length - 1
            If ComBox_Service_ID.SelectedItem.DSD_Message(i).Equals("%option1") Then
                index = i
            End If
        Next

        ' The value is shown in hex before it is passed on: a DOD_Value of 255 becomes "FF".
        DL_Value = Hex(ComboBox1.SelectedItem.DOD_Value.ToString)
        ComboDlType = ComboBox1.SelectedItem.DOD_TypeDL

        ' The byte position, hex text and DOD_TypeDL of the chosen entry are handed to
        ' UDS_vFillOptionData together.
        UDS_vFillOptionData(index, DL_Value, ComboDlType)

    End Sub

    ''' <summary>
    ''' Same steps as the ComboBox1 handler, for ComboBox2 and the "%option2" marker.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        Dim i As Integer
        Dim index As Integer
        Dim DL_Value As String = ""
        Dim ComboDlType As Integer = 0

        index = 0

        ' Search the option fix
        For i = 0 To ComBox_Service_ID.SelectedItem.DSD_Message.Length - 1
            If ComBox_Service_ID.SelectedItem.DSD_Message(i).Equals("%option2") Then
                index = i
            End If
        Next

        DL_Value = Hex(ComboBox2.SelectedItem.DOD_Value.ToString)
        ComboDlType = ComboBox2.SelectedItem.DOD_TypeDL

        UDS_vFillOptionData(index, DL_Value, ComboDlType)

    End Sub

    ''' <summary>
    ''' Same steps as the ComboBox1 handler, for ComboBox3 and the "%option3" marker.
    ''' </summary>
    Private Sub ComboBox3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox3.SelectedIndexChanged
        Dim i As Integer
        Dim index As Integer
        Dim DL_Value As String = ""
        Dim ComboDlType As Integer = 0

        index = 0

        ' Search the option fix
        For i = 0 To ComBox_Service_ID.SelectedItem.DSD_Message.Length - 1
            If ComBox_Service_ID.SelectedItem.DSD_Message(i).Equals("%option3") Then
                index = i
            End If
        Next

        DL_Value = Hex(ComboBox3.SelectedItem.DOD_Value.ToString)
        ComboDlType = ComboBox3.SelectedItem.DOD_TypeDL

        UDS_vFillOptionData(index, DL_Value, ComboDlType)

    End Sub

    ''' <summary>
    ''' Same steps as the ComboBox1 handler, for ComboBox4 and the "%option4" marker.
    ''' </summary>
    Private Sub ComboBox4_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox4.SelectedIndexChanged
        Dim i As Integer
        Dim index As Integer
        Dim DL_Value As String = ""
        Dim ComboDlType As Integer = 0

        index = 0

        ' Search the option fix
        For i = 0 To ComBox_Service_ID.SelectedItem.DSD_Message.Length - 1
            If ComBox_Service_ID.SelectedItem.DSD_Message(i).Equals("%option4") Then
                index = i
            End If
        Next

        DL_Value = Hex(ComboBox4.SelectedItem.DOD_Value.ToString)
        ComboDlType = ComboBox4.SelectedItem.DOD_TypeDL

        UDS_vFillOptionData(index, DL_Value, ComboDlType)

    End Sub

    ''' <summary>
    ''' Same steps as the ComboBox1 handler, for ComboBox5 and the "%option5" marker.
    ''' </summary>
    Private Sub ComboBox5_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox5.SelectedIndexChanged
        Dim i As Integer
        Dim index As Integer
        Dim DL_Value As String = ""
        Dim ComboDlType As Integer = 0

        index = 0

        ' Search the option fix
        For i = 0 To ComBox_Service_ID.SelectedItem.DSD_Message.Length - 1
            If ComBox_Service_ID.SelectedItem.DSD_Message(i).Equals("%option5") Then
                index = i
            End If
        Next

        DL_Value = Hex(ComboBox5.SelectedItem.DOD_Value.ToString)
        ComboDlType = ComboBox5.SelectedItem.DOD_TypeDL

        UDS_vFillOptionData(index, DL_Value, ComboDlType)

    End Sub

    ''' <summary>
    ''' Same steps as the ComboBox1 handler, for ComboBox6 and the "%option6" marker; with no marker
    ''' the value again lands at position 0.
    ''' </summary>
    Private Sub ComboBox6_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox6.SelectedIndexChanged
        Dim i As Integer
        Dim index As Integer
        Dim DL_Value As String = ""
        Dim ComboDlType As Integer = 0

        index = 0

        ' Search the option fix
        For i = 0 To ComBox_Service_ID.SelectedItem.DSD_Message.Length - 1
            If ComBox_Service_ID.SelectedItem.DSD_Message(i).Equals("%option6") Then
                index = i
            End If
        Next

        DL_Value = Hex(ComboBox6.SelectedItem.DOD_Value.ToString)
        ComboDlType = ComboBox6.SelectedItem.DOD_TypeDL

        UDS_vFillOptionData(index, DL_Value, ComboDlType)

    End Sub

End Class
