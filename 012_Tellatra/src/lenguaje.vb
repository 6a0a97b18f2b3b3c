''' <summary>
''' Switches the fixed captions of each screen to English, one routine per screen. Every routine
''' changes text only when idioma is "English". No routine ever writes Spanish text back, so going
''' back to Spanish means showing the screen again with its designer text. Controls are named here
''' by their designer names, so renaming or deleting a control on a screen stops this file from
''' compiling until the matching line is changed. A control added to a screen stays in Spanish until
''' a line for it is added here.
''' </summary>
Public Class lenguaje
    ''' <summary>
    ''' Gives the administration screen English captions for its exit menu item, its two labels and
    ''' its title bar. No list column or tab page is indexed here, so this routine has no column or
    ''' page count to keep in step with the designer.
    ''' </summary>
    Public Sub lgj_frm_admin()
        ' If idioma is Nothing or empty, this comparison is False, as it is for any value other
        ' than "English". The screen then keeps the text it already has, and no control is
        ' touched.
        If idioma = "English" Then
            frm_admin.SalirToolStripMenuItem.Text = "Exit"
            frm_admin.Label1.Text = "Mail"
            frm_admin.Label2.Text = "Text Message"
            frm_admin.Text = "Administration"
        End If
    End Sub
    ''' <summary>
    ''' Captions the tracking screen: the exit item, the Add button and four list headers. The
    ''' header lines come last, so if the list is too short, the menu item and the button are
    ''' already in English when the exception is thrown.
    ''' </summary>
    Public Sub lgj_frm_seguimiento()
        ' The test is an exact string match under VB's default Option Compare Binary. A value such
        ' as "english", or "English" with a trailing space, does not match, so the screen keeps
        ' its current text.
        If idioma = "English" Then
            frm_seguimiento.SalirToolStripMenuItem.Text = "Exit"
            frm_seguimiento.Button1.Text = "Add"
            ' Column 0 is not renamed here and keeps the text set in the designer. Columns.Item(n)
            ' throws ArgumentOutOfRangeException when the list has n or fewer columns. An
            ' exception stops this routine, so any lines after it do not run.
            frm_seguimiento.ListView1.Columns.Item(1).Text = "Date"
            frm_seguimiento.ListView1.Columns.Item(2).Text = "Time"
            frm_seguimiento.ListView1.Columns.Item(3).Text = "Operator"
            ' Item(4) is the fifth column. Counting the untouched column 0, the list needs at
            ' least five columns for this line to succeed.
            frm_seguimiento.ListView1.Columns.Item(4).Text = "Message"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_cam_list: the exit item and the first three list headers, so the list needs at
    ''' least three columns.
    ''' </summary>
    Public Sub lgj_frm_img_list()
        If idioma = "English" Then
            frm_cam_list.SalirToolStripMenuItem.Text = "Exit"
            ' These indexes are positions, not names. Reordering or inserting columns in the
            ' designer moves each caption onto a different column without any error.
            frm_cam_list.ListView1.Columns.Item(0).Text = "Date"
            frm_cam_list.ListView1.Columns.Item(1).Text = "Time"
            ' Setting a header's Text does not change the column width. A longer English caption
            ' such as this one is cut off if the column was sized in the designer for shorter
            ' text.
            frm_cam_list.ListView1.Columns.Item(2).Text = "File Location"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_report_eq: the exit item, the client and equipment labels, and the export check
    ''' box. Only Text is assigned, so the check box keeps its Checked value, and any export choice
    ''' already made stays as it was.
    ''' </summary>
    Public Sub lgj_frm_report_equ()
        If idioma = "English" Then
            frm_report_eq.SalirToolStripMenuItem.Text = "Exit"
            frm_report_eq.Label1.Text = "Client"
            frm_report_eq.Label3.Text = "Equipment"
            frm_report_eq.CheckBox1.Text = "Excel Export"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_system: the File and Exit menu items, three labels, the Save and Delete buttons
    ''' and the first list header.
    ''' </summary>
    Public Sub lgj_frm_system_equ()
        If idioma = "English" Then
            Frm_system.SalirToolStripMenuItem.Text = "Exit"
            Frm_system.ArchivoToolStripMenuItem.Text = "File"
            Frm_system.Label5.Text = "Nombre"
            Frm_system.Label3.Text = "Cuenta"
            Frm_system.Label1.Text = "Equipment Name"
            Frm_system.Button1.Text = "Save"
            Frm_system.Button2.Text = "Delete"
            ' Index 0 is the only column touched, so one column is enough for this line. Any
            ' further columns keep their designer headers.
            Frm_system.ListView1.Columns.Item(0).Text = "Equipment Name"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_equipos: three menu items, seventeen list headers, two labels and one button.
    ''' The headers sit between the menu items and the labels, so the list's column count decides
    ''' whether the labels and the button are reached.
    ''' </summary>
    Public Sub lgj_frm_equip_gen()
        If idioma = "English" Then
            frm_equipos.ReportesToolStripMenuItem.Text = "Reports"
            frm_equipos.SalirToolStripMenuItem.Text = "Reports"
            frm_equipos.ArchivoToolStripMenuItem.Text = "File"
            ' The list must hold at least 17 columns, indexes 0 to 16. If one is missing, the
            ' first absent index throws and the labels and button set below keep their Spanish
            ' text.
            frm_equipos.ListView1.Columns.Item(0).Text = "Name"
            frm_equipos.ListView1.Columns.Item(1).Text = "Mark"
            frm_equipos.ListView1.Columns.Item(2).Text = "Serial"
            frm_equipos.ListView1.Columns.Item(3).Text = "Model"
            frm_equipos.ListView1.Columns.Item(4).Text = "Version"
            frm_equipos.ListView1.Columns.Item(5).Text = "IP Address"
            frm_equipos.ListView1.Columns.Item(6).Text = "NetMask"
            frm_equipos.ListView1.Columns.Item(7).Text = "Gateway"
            frm_equipos.ListView1.Columns.Item(8).Text = "MAC Address"
            frm_equipos.ListView1.Columns.Item(9).Text = "DNS"
            frm_equipos.ListView1.Columns.Item(10).Text = "Instalation Date"
            frm_equipos.ListView1.Columns.Item(11).Text = "Active Code"
            frm_equipos.ListView1.Columns.Item(12).Text = "User"
            ' This is a header caption only. The line does not mask or otherwise change what the
            ' column's cells show.
            frm_equipos.ListView1.Columns.Item(13).Text = "Password"
            frm_equipos.ListView1.Columns.Item(14).Text = "File Location"
            frm_equipos.ListView1.Columns.Item(15).Text = "Details"
            ' State heads the last of the seventeen columns. A caption for an eighteenth column
            ' would need its own line using Item(17).
            frm_equipos.ListView1.Columns.Item(16).Text = "State"
            frm_equipos.Label6.Text = "Client"
            frm_equipos.Label1.Text = "Equipment"
            frm_equipos.Button1.Text = "Equipment"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_device: two menu items, seventeen list headers worded like those of the
    ''' equipment screen, fourteen labels and two buttons. The labels repeat most of the header
    ''' words, so the entry fields and the list columns read alike once both are translated.
    ''' </summary>
    Public Sub lgj_frm_equip_dev()
        If idioma = "English" Then
            frm_device.SalirToolStripMenuItem.Text = "Reports"
            frm_device.ArchivoToolStripMenuItem.Text = "File"
            ' Same layout as the equipment list: 17 columns, indexes 0 to 16, must exist before
            ' the labels and buttons below are reached.
            frm_device.ListView1.Columns.Item(0).Text = "Name"
            frm_device.ListView1.Columns.Item(1).Text = "Mark"
            frm_device.ListView1.Columns.Item(2).Text = "Serial"
            frm_device.ListView1.Columns.Item(3).Text = "Model"
            frm_device.ListView1.Columns.Item(4).Text = "Version"
            frm_device.ListView1.Columns.Item(5).Text = "IP Address"
            frm_device.ListView1.Columns.Item(6).Text = "NetMask"
            frm_device.ListView1.Columns.Item(7).Text = "Gateway"
            frm_device.ListView1.Columns.Item(8).Text = "MAC Address"
            frm_device.ListView1.Columns.Item(9).Text = "DNS"
            frm_device.ListView1.Columns.Item(10).Text = "Instalation Date"
            frm_device.ListView1.Columns.Item(11).Text = "Active Code"
            frm_device.ListView1.Columns.Item(12).Text = "User"
            frm_device.ListView1.Columns.Item(13).Text = "Password"
            frm_device.ListView1.Columns.Item(14).Text = "File Location"
            frm_device.ListView1.Columns.Item(15).Text = "Details"
            frm_device.ListView1.Columns.Item(16).Text = "State"
            ' The labels are not assigned in numeric order. Each caption is matched to its field
            ' by designer name, so a label's number says nothing about where it sits on the
            ' screen.
            frm_device.Label1.Text = "Mark"
            frm_device.Label10.Text = "Name"
            frm_device.Label7.Text = "Serial"
            frm_device.Label2.Text = "Model"
            frm_device.Label3.Text = "Version"
            frm_device.Label11.Text = "IP Address"
            frm_device.Label12.Text = "MAC Address"
            frm_device.Label13.Text = "Instalation Date"
            frm_device.Label18.Text = "User"
            frm_device.Label9.Text = "Active Code"
            frm_device.Label14.Text = "NetMask"
            frm_device.Label8.Text = "Details"
            frm_device.Label5.Text = "Location"
            frm_device.Label19.Text = "State"
            frm_device.Button1.Text = "Save"
            frm_device.Button2.Text = "Delete"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_state: its title, the exit item and three check boxes. Only Text changes, so
    ''' whichever of the three boxes are checked stay checked.
    ''' </summary>
    Public Sub lgj_frm_state()
        If idioma = "English" Then
            Frm_state.Text = "Partition State"
            Frm_state.SalirToolStripMenuItem.Text = "Exit"
            Frm_state.CheckBox1.Text = "Openings"
            Frm_state.CheckBox2.Text = "Closures"
            Frm_state.CheckBox3.Text = "Closing Tolerance"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_averia: four menu items, four labels, two buttons, five list headers and the
    ''' title.
    ''' </summary>
    Public Sub lgj_frm_averia()
        If idioma = "English" Then
            Frm_averia.Text = "Digital Board"
            Frm_averia.ArchivoToolStripMenuItem.Text = "File"
            Frm_averia.ToolStripMenuItem1.Text = "Technical"
            Frm_averia.ReportesToolStripMenuItem.Text = "Reports"
            Frm_averia.SalirToolStripMenuItem.Text = "Exit"
            Frm_averia.Label1.Text = "Client"
            Frm_averia.Label2.Text = "Technical / Responsible"
            ' The trailing space after Comments is part of the caption and takes up width on the
            ' label.
            Frm_averia.Label4.Text = "Newness / Comments "
            Frm_averia.Label3.Text = "Tasks"
            Frm_averia.Button1.Text = "Save"
            Frm_averia.Button2.Text = "Clear"
            ' Headers 0 to 4 need at least five columns. An exception from the first index that
            ' does not exist ends the routine at that line.
            Frm_averia.ListView1.Columns.Item(0).Text = "Technical"
            Frm_averia.ListView1.Columns.Item(1).Text = "Date"
            Frm_averia.ListView1.Columns.Item(2).Text = "Time"
            Frm_averia.ListView1.Columns.Item(3).Text = "Client"
            Frm_averia.ListView1.Columns.Item(4).Text = "Newness"
            Frm_averia.Text = "Digital Board"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_panel: the exit item, eleven labels and the title bar. No list or tab page is
    ''' indexed, so there is no column or page count here to match against the designer.
    ''' </summary>
    Public Sub lgj_frm_panel()
        If idioma = "English" Then
            Frm_panel.SalirToolStripMenuItem.Text = "Exit"
            Frm_panel.Label1.Text = "Make"
            Frm_panel.Label2.Text = "Model"
            Frm_panel.Label4.Text = "Location"
            Frm_panel.Label5.Text = "Phone Number"
            ' This is the longest caption in this routine. If the label does not auto-size, the
            ' text is clipped to its designer width. If it does auto-size, the label may grow over
            ' a neighbouring control.
            Frm_panel.Label7.Text = "Backup Phone Number"
            Frm_panel.Label6.Text = "Instalation Date"
            Frm_panel.Label8.Text = "Observation"
            Frm_panel.Label11.Text = "IP Address"
            Frm_panel.Label16.Text = "Technical"
            Frm_panel.Label15.Text = "Holdup"
            Frm_panel.Label12.Text = "Installer"
            ' The window title is assigned last, so a failure on any label above leaves the title
            ' in Spanish.
            Frm_panel.Text = "Information Alarm Panel"
        End If
    End Sub
    ''' <summary>
    ''' Captions the sign-in window: the configuration menu item, the user and password labels, and
    ''' the Accept and Cancel buttons. Only Text is assigned, so the input boxes and their contents
    ''' are not changed.
    ''' </summary>
    Public Sub lgj_frm_pass()
        If idioma = "English" Then
            ' The designer name contains an accented letter. VB identifiers allow it, and the name
            ' here must match the designer's spelling exactly.
            frmpass.ConfiguraciónToolStripMenuItem.Text = "Configuration"
            frmpass.Label1.Text = "User"
            frmpass.Label2.Text = "Password"
            frmpass.Button1.Text = "Accept"
            frmpass.Button2.Text = "Cancel"
            ' The login window title is set here. If it runs before the operator signs in, the
            ' value of idioma at that moment decides the language of this screen.
            frmpass.Text = "Tellatra 2.0 (User Authentication)"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_batones: the exit item, one label, three buttons, list headers 2 to 5 and the
    ''' title. The title is set after the header lines, so a list with fewer than six columns leaves
    ''' the title in Spanish.
    ''' </summary>
    Public Sub lgj_frm_bastones()
        If idioma = "English" Then

            frm_batones.SalirToolStripMenuItem.Text = "Exit"
            frm_batones.Label2.Text = "Name"
            frm_batones.Button18.Text = "Mail"
            frm_batones.Button1.Text = "Save"
            frm_batones.Button2.Text = "Delete"
            ' Columns 0 and 1 are left with their designer text. Only columns 2 to 5 are renamed,
            ' so the list needs at least six columns.
            frm_batones.ListView1.Columns.Item(2).Text = "Name"
            frm_batones.ListView1.Columns.Item(3).Text = "Mail"
            frm_batones.ListView1.Columns.Item(4).Text = "SMS Cell"
            frm_batones.ListView1.Columns.Item(5).Text = "Port"
            frm_batones.Text = "Tags Configuration"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_Bitacora: the exit item, seven labels, the title and nine buttons. Every line
    ''' targets a named control and none indexes a collection, so there is no column or page count
    ''' to keep in step.
    ''' </summary>
    Public Sub lgj_frm_bitacora()
        If idioma = "English" Then
            frm_Bitacora.SalirToolStripMenuItem.Text = "Exit"
            frm_Bitacora.Label1.Text = "Database"
            frm_Bitacora.Label2.Text = "Location"
            frm_Bitacora.Label3.Text = "Office"
            frm_Bitacora.Label4.Text = "Partition"
            frm_Bitacora.Label5.Text = "Event Type"
            frm_Bitacora.Label6.Text = "Zone Description or Event"
            frm_Bitacora.Label7.Text = "News (News Report)"
            frm_Bitacora.Text = "Newness Binnacle"
            frm_Bitacora.Button1.Text = "New"
            frm_Bitacora.Button2.Text = "Save"
            frm_Bitacora.Button3.Text = "Modify"
            frm_Bitacora.Button4.Text = "Delete"
            frm_Bitacora.Button5.Text = "Cancel"
            frm_Bitacora.Button6.Text = "Fir"
            frm_Bitacora.Button7.Text = "Pre"
            frm_Bitacora.Button8.Text = "Nex"
            frm_Bitacora.Button9.Text = "Las"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_bscUsr: the title, the exit item, eight labels, and the Search and Next
    ''' buttons.
    ''' </summary>
    Public Sub lgj_frm_bscusr()
        If idioma = "English" Then
            ' The title begins with a space, and that space is kept as part of the caption.
            frm_bscUsr.Text = " Search Alarm Delegates"
            frm_bscUsr.SalirToolStripMenuItem.Text = "Exit"
            frm_bscUsr.Label16.Text = "Search Criteria"
            frm_bscUsr.Label14.Text = "Code"
            frm_bscUsr.Label2.Text = "Account"
            frm_bscUsr.Label3.Text = "Office"
            frm_bscUsr.Label6.Text = "Partition Num"
            frm_bscUsr.Label7.Text = "Partition Name"
            frm_bscUsr.Label10.Text = "User Num"
            frm_bscUsr.Label11.Text = "User Name"
            frm_bscUsr.Button1.Text = "Search"
            frm_bscUsr.Button2.Text = "Next"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_Cam_IP: the exit item, four labels in capitals, three list headers and two
    ''' buttons.
    ''' </summary>
    Public Sub lgj_frm_camara_ip()
        If idioma = "English" Then
            Frm_Cam_IP.SalirToolStripMenuItem.Text = "Exit"
            Frm_Cam_IP.Label1.Text = "ACCOUNT"
            Frm_Cam_IP.Label3.Text = "CLIENT"
            Frm_Cam_IP.Label5.Text = "ADDRESS"
            Frm_Cam_IP.Label7.Text = "ZONE ASOCIATION"
            ' The headers are assigned before the two buttons. Example: with two columns, Item(2)
            ' throws, so Save and Delete keep their Spanish text while Area and Address are
            ' already set.
            Frm_Cam_IP.ListView1.Columns.Item(0).Text = "Area"
            Frm_Cam_IP.ListView1.Columns.Item(1).Text = "Address"
            Frm_Cam_IP.ListView1.Columns.Item(2).Text = "Zone"
            Frm_Cam_IP.Button1.Text = "Save"
            Frm_Cam_IP.Button2.Text = "Delete"
        End If
    End Sub
    ''' <summary>
    ''' Captions the password-change dialog: three labels and two buttons. Only captions change; the
    ''' text boxes and their contents are untouched.
    ''' </summary>
    Public Sub lgj_frm_chpass()
        If idioma = "English" Then
            frm_chpass.Label1.Text = "Previous Password"
            frm_chpass.Label2.Text = "New Password"
            frm_chpass.Label3.Text = "Confirmation"
            frm_chpass.Button1.Text = "Acept"
            frm_chpass.Button2.Text = "Cancel"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_client: six menu items, a group box, many labels and check boxes, nine buttons
    ''' and the title. Nothing here is indexed by position, so there is no column or page count to
    ''' keep in step with the designer.
    ''' </summary>
    Public Sub lgj_frm_client()
        If idioma = "English" Then
            frm_client.SalirToolStripMenuItem.Text = "Exit"
            frm_client.FotosToolStripMenuItem.Text = "Photos"
            frm_client.RecordatoriosToolStripMenuItem.Text = "Reminders"
            frm_client.CámarasIPToolStripMenuItem.Text = "IP Cameras"
            frm_client.ToolStripMenuItem1.Text = "Panel Data"
            frm_client.SeguimientoToolStripMenuItem.Text = "Tracing"
            frm_client.Label2.Text = "Account"
            frm_client.Label3.Text = "Name"
            frm_client.Label4.Text = "Address"
            frm_client.Label6.Text = "City"
            ' A group box's Text is the caption drawn in its border. The controls inside it are
            ' captioned by their own lines below, not by this one.
            frm_client.GroupBox1.Text = "Partitions"
            frm_client.Label8.Text = "Number"
            frm_client.Label9.Text = "Name"
            frm_client.Label10.Text = "Table"
            frm_client.Label11.Text = "Phone 1"
            frm_client.Label12.Text = "Phone 2"
            frm_client.Label13.Text = "Phone 3"
            frm_client.Label27.Text = "Inactivity"
            frm_client.CheckBox1.Text = "Auto Test"
            frm_client.CheckBox2.Text = "Synchronous"
            frm_client.CheckBox4.Text = "Control Return Opening"
            frm_client.Label30.Text = "Days"
            frm_client.Label31.Text = "Monitoring Start"
            frm_client.CheckBox3.Text = "Not Call in Openings"
            frm_client.Label15.Text = "Police"
            frm_client.Label17.Text = "Firefighters"
            frm_client.Label5.Text = "General Panic Key"
            frm_client.Label29.Text = "Google Map"
            frm_client.Label28.Text = "Notes and References"
            frm_client.Button12.Text = "Emergent Numbers"
            frm_client.Button8.Text = "Groups"
            frm_client.Button4.Text = "Save"
            frm_client.Button5.Text = "Delete"
            frm_client.Button1.Text = "Schedule"
            frm_client.Button2.Text = "Users"
            frm_client.Button3.Text = "Zones"
            frm_client.Button7.Text = "Mail"
            frm_client.Button9.Text = "Notifications"
            frm_client.Text = "Client Data"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_coment: two buttons, one list header, a label and the title. If the list has no
    ''' columns, Item(0) throws, and the label and the title keep their Spanish text.
    ''' </summary>
    Public Sub lgj_frm_coment()
        If idioma = "English" Then
            ' The "(F12)" is caption text only. Assigning Text does not bind a key, so the caption
            ' and the key actually handled must be kept in step by hand.
            frm_coment.Button1.Text = "Accept (F12)"
            frm_coment.Button2.Text = "Cancel"
            frm_coment.ListView1.Columns.Item(0).Text = "Comments"
            frm_coment.Label1.Text = "Comment"
            frm_coment.Text = "Comments"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_comentarios: the exit item, a label, the single list header at index 0, and the
    ''' Add and Delete buttons. The header line runs before the buttons, so a list with no columns
    ''' leaves both buttons untranslated.
    ''' </summary>
    Public Sub lgj_frm_comentario()
        If idioma = "English" Then
            frm_comentarios.SalirToolStripMenuItem.Text = "Exit"
            frm_comentarios.Label1.Text = "Comment"
            frm_comentarios.ListView1.Columns.Item(0).Text = "Comments"
            frm_comentarios.Button1.Text = "Add"
            frm_comentarios.Button2.Text = "Delete"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_conf_rec_gprs: the exit item, labels, five group boxes, the title and two radio
    ''' buttons. Four Position and Quantity label pairs carry the same words, so each pair is tied
    ''' to its group box only by its designer names: 9 and 10, 12 and 11, 14 and 13, and 3 and 4.
    ''' </summary>
    Public Sub lgj_frm_conf_rec_gprs()
        If idioma = "English" Then
            frm_conf_rec_gprs.SalirToolStripMenuItem.Text = "Exit"
            frm_conf_rec_gprs.Label1.Text = "Port"
            frm_conf_rec_gprs.Label2.Text = "Character Start"
            frm_conf_rec_gprs.GroupBox3.Text = "Account"
            frm_conf_rec_gprs.GroupBox2.Text = "Event"
            frm_conf_rec_gprs.GroupBox1.Text = "Partition"
            frm_conf_rec_gprs.Label8.Text = "Position Plot 4 Characters"
            frm_conf_rec_gprs.GroupBox4.Text = "User or Zone"
            frm_conf_rec_gprs.Label7.Text = "Character End"
            frm_conf_rec_gprs.Text = "Configuration GPRS Receiver"
            frm_conf_rec_gprs.GroupBox5.Text = "Response"
            frm_conf_rec_gprs.Label9.Text = "Position"
            frm_conf_rec_gprs.Label10.Text = "Quantity"
            frm_conf_rec_gprs.Label12.Text = "Position"
            frm_conf_rec_gprs.Label11.Text = "Quantity"
            frm_conf_rec_gprs.Label14.Text = "Position"
            frm_conf_rec_gprs.Label13.Text = "Quantity"
            frm_conf_rec_gprs.Label3.Text = "Position"
            frm_conf_rec_gprs.Label4.Text = "Quantity"
            ' Changing a radio button's Text leaves its Checked state alone, so the reply option
            ' currently selected does not change.
            frm_conf_rec_gprs.RadioButton1.Text = "Reply Received Event"
            frm_conf_rec_gprs.RadioButton2.Text = "Reply ACK Event"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_conf_rec_ip: the exit item and two IP Address and Port label pairs, Label2 with
    ''' Label1 and Label3 with Label4.
    ''' </summary>
    Public Sub lgj_frm_conf_rec_ip()
        If idioma = "English" Then
            frm_conf_rec_ip.SalirToolStripMenuItem.Text = "Exit"
            frm_conf_rec_ip.Label2.Text = "IP Address"
            frm_conf_rec_ip.Label1.Text = "Port"
            frm_conf_rec_ip.Label3.Text = "IP Address"
            frm_conf_rec_ip.Label4.Text = "Port"
        End If
    End Sub

    ''' <summary>
    ''' Captions only the exit item and the port label of frm_conf_internet. The rest of that screen
    ''' is not touched by this routine.
    ''' </summary>
    Public Sub lgj_frm_conf_internet()
        If idioma = "English" Then
            frm_conf_internet.SalirToolStripMenuItem.Text = "Exit"
            frm_conf_internet.Label2.Text = "Port"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_conf_ser: the title, five serial-port labels, eight Save buttons and the exit
    ''' item.
    ''' </summary>
    Public Sub lgj_frm_conf_ser()
        If idioma = "English" Then
            frm_conf_ser.Text = "Serial Receiver Configuration"
            frm_conf_ser.Label9.Text = "Port"
            frm_conf_ser.Label10.Text = "Speed"
            frm_conf_ser.Label11.Text = "Data Bits"
            frm_conf_ser.Label12.Text = "Parity"
            frm_conf_ser.Label13.Text = "Stop Bits"
            frm_conf_ser.Button1.Text = "Save"
            ' Each of these buttons gets the same caption. They are separate controls, and each
            ' one must exist on the screen.
            frm_conf_ser.Button2.Text = "Save"
            frm_conf_ser.Button3.Text = "Save"
            frm_conf_ser.Button4.Text = "Save"
            frm_conf_ser.Button5.Text = "Save"
            frm_conf_ser.Button6.Text = "Save"
            frm_conf_ser.Button7.Text = "Save"
            frm_conf_ser.Button8.Text = "Save"
            frm_conf_ser.SalirToolStripMenuItem.Text = "Exit"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_conf_sms: the exit item and seven labels. Labels 1 to 5 carry the same serial
    ''' settings, in the same order, as the serial receiver screen.
    ''' </summary>
    Public Sub lgj_frm_conf_sms()
        If idioma = "English" Then
            frm_conf_sms.SalirToolStripMenuItem.Text = "Exit"
            frm_conf_sms.Label7.Text = "Comapny"
            frm_conf_sms.Label1.Text = "Port"
            frm_conf_sms.Label2.Text = "Speed"
            frm_conf_sms.Label3.Text = "Data Bits"
            frm_conf_sms.Label4.Text = "Parity"
            frm_conf_sms.Label5.Text = "Stop Bits"
            frm_conf_sms.Label6.Text = "Secutiry PING"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_correos: the exit item, Save and Delete, one header in each of two lists, and
    ''' two labels. Because index 1 is used, ListView1 needs at least two columns before the labels
    ''' are reached.
    ''' </summary>
    Public Sub lgj_frm_correos()
        If idioma = "English" Then
            frm_correos.SalirToolStripMenuItem.Text = "Exit"
            frm_correos.Button1.Text = "Save"
            frm_correos.Button2.Text = "Delete"
            ' Column 0 of ListView1 keeps its designer text. ListView2 only needs one column for
            ' its caption.
            frm_correos.ListView1.Columns.Item(1).Text = "Mail"
            frm_correos.ListView2.Columns.Item(0).Text = "Type"
            frm_correos.Label3.Text = "Email Address"
            frm_correos.Label4.Text = "Reference"
        End If
    End Sub
    ''' <summary>
    ''' Uses the same captions as frm_correos, written to frm_correos_group. ListView1 needs two
    ''' columns and ListView2 one, and the two labels come after those header lines.
    ''' </summary>
    Public Sub lgj_frm_correos_group()
        If idioma = "English" Then
            frm_correos_group.SalirToolStripMenuItem.Text = "Exit"
            frm_correos_group.Button1.Text = "Save"
            frm_correos_group.Button2.Text = "Delete"
            frm_correos_group.ListView1.Columns.Item(1).Text = "Mail"
            frm_correos_group.ListView2.Columns.Item(0).Text = "Type"
            frm_correos_group.Label3.Text = "Email Address"
            frm_correos_group.Label4.Text = "Reference"
        End If
    End Sub


    ''' <summary>
    ''' Captions frm_correos_tag_gprs: the exit item, Save and Delete, and the headers at ListView1
    ''' index 1 and ListView2 index 0.
    ''' </summary>
    Public Sub lgj_frm_correos_tag_gprs()
        If idioma = "English" Then
            frm_correos_tag_gprs.SalirToolStripMenuItem.Text = "Exit"
            frm_correos_tag_gprs.Button1.Text = "Save"
            frm_correos_tag_gprs.Button2.Text = "Delete"
            frm_correos_tag_gprs.ListView1.Columns.Item(1).Text = "Mail"
            frm_correos_tag_gprs.ListView2.Columns.Item(0).Text = "Type"
            frm_correos.Label3.Text = "Email Address"
            frm_correos.Label4.Text = "Reference"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_ctr_aper_cie: the exit item, four radio buttons, a label and four list headers,
    ''' indexes 0 to 3. The radio captions change without changing which radio button is checked.
    ''' </summary>
    Public Sub lgj_frm_ctr_aper_cie()
        If idioma = "English" Then
            Frm_ctr_aper_cie.SalirToolStripMenuItem.Text = "Exit"
            Frm_ctr_aper_cie.RadioButton1.Text = "Open Partitions"
            Frm_ctr_aper_cie.RadioButton2.Text = "Closed Partitions"
            Frm_ctr_aper_cie.RadioButton3.Text = "Partitions Unopened"
            Frm_ctr_aper_cie.RadioButton4.Text = "Partitions Unclosed"
            Frm_ctr_aper_cie.Label1.Text = "State Partitioned"
            Frm_ctr_aper_cie.ListView1.Columns.Item(0).Text = "Account"
            Frm_ctr_aper_cie.ListView1.Columns.Item(1).Text = "Client"
            Frm_ctr_aper_cie.ListView1.Columns.Item(2).Text = "Num"
            Frm_ctr_aper_cie.ListView1.Columns.Item(3).Text = "Partition"
        End If
    End Sub
    ''' <summary>
    ''' Only the exit item of frm_dat_ev is captioned. The rest of that screen is not touched by
    ''' this routine.
    ''' </summary>
    Public Sub lgj_frm_dat_ev()
        If idioma = "English" Then
            frm_dat_ev.SalirToolStripMenuItem.Text = "Exit"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_desh: the title, the exit item, a label, Add and Remove, and list headers 0 to
    ''' 4, so the list needs at least five columns. The headers come last, so a shorter list only
    ''' leaves some header captions untranslated.
    ''' </summary>
    Public Sub lgj_frm_desh()
        If idioma = "English" Then
            frm_desh.Text = "Disabled Accounts"
            frm_desh.SalirToolStripMenuItem.Text = "Exit"
            frm_desh.Label1.Text = "Account"
            frm_desh.Button1.Text = "Add"
            frm_desh.Button2.Text = "Remove"
            frm_desh.ListView1.Columns.Item(0).Text = "Date"
            frm_desh.ListView1.Columns.Item(1).Text = "Time"
            frm_desh.ListView1.Columns.Item(2).Text = "Account"
            frm_desh.ListView1.Columns.Item(3).Text = "Name"
            frm_desh.ListView1.Columns.Item(4).Text = "Opr"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_enlace: the exit item, seven list headers with indexes 0 to 6, and two marking
    ''' menu items. The marking items are written after the headers. Example: with six columns,
    ''' Item(6) throws, and both Mark All and Unmark All keep their Spanish text.
    ''' </summary>
    Public Sub lgj_frm_enlace()
        If idioma = "English" Then
            Frm_enlace.SalirToolStripMenuItem.Text = "Exit"
            Frm_enlace.ListView1.Columns.Item(0).Text = "Time"
            Frm_enlace.ListView1.Columns.Item(1).Text = "Account"
            Frm_enlace.ListView1.Columns.Item(2).Text = "Client"
            Frm_enlace.ListView1.Columns.Item(3).Text = "Code"
            Frm_enlace.ListView1.Columns.Item(4).Text = "Type"
            Frm_enlace.ListView1.Columns.Item(5).Text = "Description"
            Frm_enlace.ListView1.Columns.Item(6).Text = "Index"
            Frm_enlace.MarcarTodoToolStripMenuItem.Text = "Mark All"
            Frm_enlace.DesmarcarTodoToolStripMenuItem.Text = "Unmark All"
        End If
    End Sub
    ''' <summary>
    ''' Captions the exit item and the Excel export menu item of Frm_est_hst.
    ''' </summary>
    Public Sub lgj_frm_est_hst()
        If idioma = "English" Then
            Frm_est_hst.SalirToolStripMenuItem.Text = "Exit"
            Frm_est_hst.ExportarAExcelToolStripMenuItem.Text = "Excel Export"
            Frm_est_hst.Label1.Text = "Normal Historical"
            Frm_est_hst.Label1.Text = "Delayed Historical"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_events: fifteen labels, a check box, seventeen buttons and three more labels.
    ''' Nothing here is indexed by position, so there is no column or page count to keep in step
    ''' with the designer.
    ''' </summary>
    Public Sub lgj_frm_events()
        If idioma = "English" Then
            frm_events.Label1.Text = "Account"
            frm_events.Label4.Text = "Partition"
            frm_events.Label7.Text = "Address"
            frm_events.Label9.Text = "City"
            frm_events.Label13.Text = "Phones"
            frm_events.Label17.Text = "Event"
            frm_events.Label22.Text = "Type"
            frm_events.Label24.Text = "Description"
            frm_events.Label52.Text = "General Keyword"
            frm_events.Label47.Text = "Keyword"
            frm_events.Label42.Text = "Police"
            frm_events.Label43.Text = "Firefighters"
            frm_events.Label27.Text = "Entry"
            frm_events.Label28.Text = "Exit"
            frm_events.Label49.Text = "Station"
            frm_events.CheckBox1.Text = "Binnacle"
            ' The function-key hints in these captions are plain text. Changing a caption does not
            ' change which key opens the action, and changing the key handling does not update
            ' these captions.
            frm_events.Button1.Text = "Hystory (F2)"
            frm_events.Button2.Text = "Zone (F3)"
            frm_events.Button3.Text = "Users (F6)"
            frm_events.Button4.Text = "Schedules (F7)"
            frm_events.Button5.Text = "Photos (F9)"
            ' The "&" is a mnemonic marker. It is not shown, the letter after it is underlined,
            ' and Alt plus that letter activates the button: Alt+R here, Alt+M and Alt+L on the
            ' next two. Two controls in one window with the same mnemonic letter conflict, so a
            ' new caption should keep the letters distinct.
            frm_events.Button9.Text = "&Reminders"
            frm_events.Button10.Text = "IP Ca&mera"
            frm_events.Button11.Text = "&Links"
            frm_events.Button12.Text = "Partitions Status"
            frm_events.Button13.Text = "Linking All"
            frm_events.Button14.Text = "Process"
            frm_events.Button15.Text = "Tracing"
            frm_events.Button17.Text = "Emergent Numbers"
            frm_events.Button18.Text = "Notes"
            frm_events.Button6.Text = "Comment (F4)"
            frm_events.Button7.Text = "Pending (F11)"
            frm_events.Button8.Text = "Attend (F10)"
            frm_events.Label11.Text = "Groups"
            frm_events.Label12.Text = "Receiver"
            frm_events.Label54.Text = "Line"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_emergentes: the title, the exit item, Add and Remove, four list headers and
    ''' four labels. The labels repeat the header words. Because they come after the headers, they
    ''' stay in Spanish if the list has fewer than five columns.
    ''' </summary>
    Public Sub lgj_frm_emergente()
        If idioma = "English" Then
            frm_emergentes.Text = "Emergent Numbres of Support"
            frm_emergentes.SalirToolStripMenuItem.Text = "Exit"
            frm_emergentes.Button1.Text = "Add"
            frm_emergentes.Button2.Text = "Remove"
            ' Column 0 is left as designed. Columns 1 to 4 need the list to hold at least five
            ' columns.
            frm_emergentes.ListView1.Columns.Item(1).Text = "Number"
            frm_emergentes.ListView1.Columns.Item(2).Text = "Name"
            frm_emergentes.ListView1.Columns.Item(3).Text = "Relation"
            frm_emergentes.ListView1.Columns.Item(4).Text = "Observations"
            frm_emergentes.Label1.Text = "Number"
            frm_emergentes.Label2.Text = "Name"
            frm_emergentes.Label3.Text = "Relation"
            frm_emergentes.Label4.Text = "Observations"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_grupo: the title, the exit item, four labels in capitals, Add and Remove, and
    ''' three list headers with indexes 0 to 2, so the list needs at least three columns.
    ''' </summary>
    Public Sub lgj_frm_grupo()
        If idioma = "English" Then
            Frm_grupo.Text = "Client Groups"
            Frm_grupo.SalirToolStripMenuItem.Text = "Exit"
            Frm_grupo.Label4.Text = "ACCOUNT"
            Frm_grupo.Label5.Text = "NAME"
            Frm_grupo.Label6.Text = "GROUPS"
            Frm_grupo.Label7.Text = "DESCRIPTION"
            Frm_grupo.Button1.Text = "Add"
            Frm_grupo.Button2.Text = "Remove"
            Frm_grupo.ListView1.Columns.Item(0).Text = "GROUP"
            Frm_grupo.ListView1.Columns.Item(1).Text = "DESCRIPTION"
            Frm_grupo.ListView1.Columns.Item(2).Text = "Index"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_hist: the title, the exit item, two labels, two list headers, three option
    ''' controls, six radio buttons, the Next button and two more labels. Only Text is assigned, so
    ''' whichever option or radio button is selected stays selected.
    ''' </summary>
    Public Sub lgj_frm_hist()
        If idioma = "English" Then
            frm_hist.Text = "Client Information"
            frm_hist.SalirToolStripMenuItem.Text = "Exit"
            frm_hist.Label1.Text = "Client"
            frm_hist.Label2.Text = "Search"
            ' Header texts for the partition list. The list needs at least two columns.
            frm_hist.ListView1.Columns.Item(0).Text = "Num_Part"
            frm_hist.ListView1.Columns.Item(1).Text = "PARTITIONS"
            frm_hist.option1.Text = "History"
            frm_hist.option2.Text = "Zoning"
            frm_hist.option3.Text = "Users"
            frm_hist.RadioButton1.Text = "IP Cameras"
            frm_hist.RadioButton2.Text = "Reminders"
            frm_hist.RadioButton3.Text = "Client Data"
            frm_hist.RadioButton4.Text = "Tracing"
            frm_hist.RadioButton5.Text = "Panel Data"
            frm_hist.RadioButton6.Text = "Emerget Numbers"
            frm_hist.Button2.Text = "Next"
            frm_hist.Label3.Text = "Account"
            frm_hist.Label4.Text = "Name"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_horarios: the title, the exit item, seven weekday labels, eleven schedule
    ''' labels and three check boxes. Open and Close each appear three times, so each pair is told
    ''' apart only by its label numbers: 13 and 17, 14 and 16, and 15 and 18.
    ''' </summary>
    Public Sub lgj_frm_horario()
        If idioma = "English" Then
            frm_horarios.Text = "Schedule"
            frm_horarios.SalirToolStripMenuItem.Text = "Exit"
            frm_horarios.Label3.Text = "MONDAY"
            frm_horarios.Label4.Text = "TUESDAY"
            frm_horarios.Label5.Text = "WEDNESDAY"
            frm_horarios.Label6.Text = "THURSDAY"
            frm_horarios.Label7.Text = "FRIDAY"
            frm_horarios.Label8.Text = "SATURDAY"
            frm_horarios.Label9.Text = "SUNDAY"
            frm_horarios.Label10.Text = "Schedule 1"
            frm_horarios.Label13.Text = "Open"
            frm_horarios.Label17.Text = "Close"
            frm_horarios.Label11.Text = "Schedule 2"
            frm_horarios.Label14.Text = "Open"
            frm_horarios.Label16.Text = "Close"
            frm_horarios.Label12.Text = "Time Delay Opening / Closing"
            frm_horarios.Label15.Text = "Open"
            frm_horarios.Label18.Text = "Close"
            frm_horarios.Label20.Text = "Opening Delay Time"
            frm_horarios.Label19.Text = "CLOSING TOLERANCE"
            frm_horarios.CheckBox1.Text = "Active 1"
            frm_horarios.CheckBox2.Text = "Active 2"
            frm_horarios.CheckBox3.Text = "Active"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_img: its title, the exit item and the maps menu item.
    ''' </summary>
    Public Sub lgj_frm_img()
        If idioma = "English" Then
            frm_img.Text = "Images"
            frm_img.SalirToolStripMenuItem.Text = "Exit"
            frm_img.MapaToolStripMenuItem.Text = "Maps"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_img1: the title, eight Image labels, eight Browse buttons and the exit item.
    ''' The number in each caption matches the label's designer number, from Label1 with Image 1 to
    ''' Label8 with Image 8.
    ''' </summary>
    Public Sub lgj_frm_img1()
        If idioma = "English" Then
            frm_img1.Text = "Store Images"
            frm_img1.Label1.Text = "Image 1"
            frm_img1.Label2.Text = "Image 2"
            frm_img1.Label3.Text = "Image 3"
            frm_img1.Label4.Text = "Image 4"
            frm_img1.Label5.Text = "Image 5"
            frm_img1.Label6.Text = "Image 6"
            ' Eight label and button pairs, numbered 1 to 8. Each name must exist on the screen or
            ' this file does not compile.
            frm_img1.Label7.Text = "Image 7"
            frm_img1.Label8.Text = "Image 8"
            ' The same caption goes on all eight buttons. Only captions change here; what each
            ' button does when clicked is not touched.
            frm_img1.Button1.Text = "Browse"
            frm_img1.Button2.Text = "Browse"
            frm_img1.Button3.Text = "Browse"
            frm_img1.Button4.Text = "Browse"
            frm_img1.Button5.Text = "Browse"
            frm_img1.Button6.Text = "Browse"
            frm_img1.Button7.Text = "Browse"
            frm_img1.Button8.Text = "Browse"
            frm_img1.SalirToolStripMenuItem.Text = "Exit"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_lst_IP: the title and the account and client labels. This routine sets no exit
    ''' item on that screen.
    ''' </summary>
    Public Sub lgj_frm_lst_ip()
        If idioma = "English" Then
            Frm_lst_IP.Text = "IP Cameras List"
            Frm_lst_IP.Label1.Text = "Account"
            Frm_lst_IP.Label3.Text = "Client"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_misc, a tabbed settings screen. It sets the title, two menu items and seven tab
    ''' pages, then a first group of labels, lists and buttons, and then, inside a page-count test,
    ''' a second group.
    ''' </summary>
    Public Sub lgj_frm_misc()
        If idioma = "English" Then
            frm_misc.Text = "Miscellaneous Settings"
            frm_misc.SalirToolStripMenuItem.Text = "Exit"
            frm_misc.ToolStripMenuItem1.Text = "Comment"
            frm_misc.RegistroToolStripMenuItem.Text = "Register"
            ' Tab captions are set by position, 0 to 6. Reordering the tabs in the designer gives
            ' each tab another tab's caption. With fewer than seven pages, Item(6) throws
            ' ArgumentOutOfRangeException and nothing after it in this routine runs.
            frm_misc.TabControl1.TabPages.Item(0).Text = "Cities"
            frm_misc.TabControl1.TabPages.Item(1).Text = "Groups"
            frm_misc.TabControl1.TabPages.Item(2).Text = "Types"
            frm_misc.TabControl1.TabPages.Item(3).Text = "Holidays"
            frm_misc.TabControl1.TabPages.Item(4).Text = "Backup"
            frm_misc.TabControl1.TabPages.Item(5).Text = "Station"
            frm_misc.TabControl1.TabPages.Item(6).Text = "Account Change"
            frm_misc.Label1.Text = "City"
            frm_misc.Label2.Text = "Police"
            frm_misc.Label3.Text = "Firefighters"
            ' ListView1, ListView2 and ListView3 need one, two and one columns for their header
            ' lines.
            frm_misc.ListView1.Columns.Item(0).Text = "Cities"
            frm_misc.Button1.Text = "New"
            frm_misc.Button2.Text = "Save"
            frm_misc.Button3.Text = "Modify"
            frm_misc.Button4.Text = "Delete"
            frm_misc.Button5.Text = "Cancel"
            frm_misc.Label5.Text = "Group"
            frm_misc.Label6.Text = "Description"
            frm_misc.ListView2.Columns.Item(0).Text = "Group"
            frm_misc.ListView2.Columns.Item(1).Text = "Description"
            frm_misc.Button6.Text = "New"
            frm_misc.Button7.Text = "Save"
            frm_misc.Button8.Text = "Modify"
            frm_misc.Button9.Text = "Delete"
            frm_misc.Button10.Text = "Cancel"
            frm_misc.Button18.Text = "Mail"
            frm_misc.Label7.Text = "Types"
            frm_misc.ListView3.Columns.Item(0).Text = "Types"
            frm_misc.Button11.Text = "New"
            frm_misc.Button12.Text = "Save"
            frm_misc.Button13.Text = "Cancel"
            ' This block runs only while the tab control holds more than two pages. With two pages
            ' or fewer, the menu item, the labels, the lists and the buttons below keep their
            ' Spanish text. For example, with three pages the block runs; with two it is skipped.
            If frm_misc.TabControl1.TabPages.Count > 2 Then
                ' The page-count test comes after Item(6) has already run. Example: with five
                ' pages, Item(5) throws, so the routine stops at the tab captions and never
                ' reaches the test.
                frm_misc.AdministraciónToolStripMenuItem.Text = "Administration"
                frm_misc.Label7.Text = "Date"
                frm_misc.Label8.Text = "Reason"
                ' ListView4 needs at least three columns and ListView5 at least five, or the first
                ' missing index throws. Every line after the failing one is then skipped.
                frm_misc.ListView4.Columns.Item(0).Text = "Id"
                frm_misc.ListView4.Columns.Item(1).Text = "Date"
                frm_misc.ListView4.Columns.Item(2).Text = "Reason"
                frm_misc.Button16.Text = "Add"
                frm_misc.Button15.Text = "Save"
                frm_misc.Button14.Text = "Remove"
                ' Only the captions of the backup controls change. The interval and location
                ' values they describe are not read or changed here.
                frm_misc.Label10.Text = "Automatic Backup Data Base Tellatra"
                frm_misc.Label11.Text = "Interval days"
                frm_misc.Label15.Text = "Choose Backup Location"
                frm_misc.Button21.Text = "Browse"
                frm_misc.Button22.Text = "Save"
                frm_misc.Label16.Text = "Disable Stations"
                ' Example: if ListView5 has four columns, Item(4) throws, so Button23, Button24,
                ' Label17, Label18 and Button26 keep their Spanish text.
                frm_misc.ListView5.Columns.Item(0).Text = "Id"
                frm_misc.ListView5.Columns.Item(1).Text = "Station"
                frm_misc.ListView5.Columns.Item(2).Text = "Date"
                frm_misc.ListView5.Columns.Item(3).Text = "Time"
                frm_misc.ListView5.Columns.Item(4).Text = "Operator"
                frm_misc.Button23.Text = "Add"
                frm_misc.Button24.Text = "Remove"
                frm_misc.Label17.Text = "Current Account"
                frm_misc.Label18.Text = "New Account"
                frm_misc.Button26.Text = "Change"
            End If

        End If
    End Sub
    ''' <summary>
    ''' Captions frm_opclient: the title, the exit item, labels, seven buttons, four tab pages, nine
    ''' radio buttons, five check boxes and two lists.
    ''' </summary>
    Public Sub lgj_frm_opclient()
        If idioma = "English" Then
            frm_opclient.Text = "Add / Edit / Remove / List"
            frm_opclient.SalirToolStripMenuItem.Text = "Exit"
            frm_opclient.Label1.Text = "Account Number"
            frm_opclient.Label2.Text = "Account Number"
            frm_opclient.Label3.Text = "Account Number"
            frm_opclient.Label3.Text = "Groups"
            frm_opclient.Label5.Text = "Client"
            frm_opclient.Label6.Text = "Partitions"
            frm_opclient.Button1.Text = "Add"
            frm_opclient.Button2.Text = "Remove"
            frm_opclient.Button3.Text = "Search"
            frm_opclient.Button4.Text = "Accept"
            ' Tab pages 0 to 3 are captioned by position. The tab control must hold at least four
            ' pages, and their order must stay Add, Edit, Remove, List for the captions to match.
            frm_opclient.TabControl1.TabPages.Item(0).Text = "Add"
            frm_opclient.TabControl1.TabPages.Item(1).Text = "Edit"
            frm_opclient.TabControl1.TabPages.Item(2).Text = "Remove"
            frm_opclient.TabControl1.TabPages.Item(3).Text = "List"
            ' Radio buttons in one container behave as one group. Changing their captions does not
            ' change which one is selected.
            frm_opclient.RadioButton4.Text = "Name"
            frm_opclient.RadioButton5.Text = "Address"
            frm_opclient.RadioButton1.Text = "General Data"
            frm_opclient.RadioButton2.Text = "Assigned Accounts"
            frm_opclient.RadioButton3.Text = "Address Labels"
            frm_opclient.RadioButton6.Text = "Email List"
            frm_opclient.RadioButton7.Text = "SMS List"
            frm_opclient.RadioButton8.Text = "Telegram List"
            frm_opclient.RadioButton9.Text = "Alarm Panel List"
            frm_opclient.CheckBox1.Text = "General Information"
            frm_opclient.CheckBox2.Text = "Users"
            frm_opclient.CheckBox3.Text = "Zones"
            frm_opclient.CheckBox4.Text = "Schedule"
            frm_opclient.CheckBox5.Text = "Excel Export"
            frm_opclient.Label7.Text = "Search"
            frm_opclient.Button5.Text = "Search"
            frm_opclient.Button6.Text = "Next"
            frm_opclient.Button7.Text = "Cancel"
            ' ListView1 needs three columns and ListView2 two. These are the last lines of the
            ' routine, so a missing column here leaves every earlier caption already translated.
            frm_opclient.ListView1.Columns.Item(0).Text = "Account"
            frm_opclient.ListView1.Columns.Item(1).Text = "Account Name"
            frm_opclient.ListView1.Columns.Item(2).Text = "Address"
            frm_opclient.ListView2.Columns.Item(0).Text = "Num_Part"
            frm_opclient.ListView2.Columns.Item(1).Text = "Partitions"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_opr: the title, the exit and log menu items, three labels, Save and Delete, and
    ''' eight check boxes. The check boxes get new captions only, and their checked states are
    ''' neither read nor set.
    ''' </summary>
    Public Sub lgj_frm_opr()
        If idioma = "English" Then
            frm_opr.Text = "Operators settings"
            frm_opr.SalirToolStripMenuItem.Text = "Exit"
            frm_opr.LogDeRegistrosToolStripMenuItem.Text = "Log Records"
            frm_opr.Label1.Text = "User"
            frm_opr.Label2.Text = "Name"
            frm_opr.Label3.Text = "Station"
            frm_opr.Button2.Text = "Save"
            frm_opr.Button4.Text = "Delete"
            frm_opr.CheckBox1.Text = "Configuration"
            frm_opr.CheckBox2.Text = "Binnacle"
            frm_opr.CheckBox3.Text = "Historical Reports"
            frm_opr.CheckBox4.Text = "Client Manager"
            frm_opr.CheckBox5.Text = "Add Clients"
            frm_opr.CheckBox6.Text = "Modify Clients"
            frm_opr.CheckBox7.Text = "Remove Clients"
            frm_opr.CheckBox8.Text = "Disabling Accounts"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_polling: the title, the exit item, two labels, Save and Clear, and the first
    ''' list header. The header is the last line, so a list without columns leaves only that caption
    ''' in Spanish.
    ''' </summary>
    Public Sub lgj_frm_polling()
        If idioma = "English" Then
            frm_polling.Text = "Monitoring List IP Address"
            frm_polling.SalirToolStripMenuItem.Text = "Exit"
            frm_polling.Label1.Text = "Account"
            frm_polling.Label2.Text = "IP Address"
            frm_polling.Button1.Text = "Save"
            frm_polling.Button2.Text = "Clear"
            frm_polling.ListView1.Columns.Item(0).Text = "Account"

        End If
    End Sub
    ''' <summary>
    ''' Only the exit item of Frm_procedimiento_evt is captioned here.
    ''' </summary>
    Public Sub lgj_frm_procedimiento()
        If idioma = "English" Then
            Frm_procedimiento_evt.SalirToolStripMenuItem.Text = "Exit"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_Recordatorios: the exit item, four labels, Add and Remove, and four list
    ''' headers with indexes 0 to 3. The headers come last, so the list needs at least four columns
    ''' for all of them to change.
    ''' </summary>
    Public Sub lgj_frm_recordatprios()
        If idioma = "English" Then
            Frm_Recordatorios.SalirToolStripMenuItem.Text = "Exit"
            Frm_Recordatorios.Label1.Text = "Start Date"
            Frm_Recordatorios.Label2.Text = "End Date"
            Frm_Recordatorios.Label3.Text = "Message"
            Frm_Recordatorios.Label4.Text = "List"
            Frm_Recordatorios.Button1.Text = "Add"
            Frm_Recordatorios.Button2.Text = "Remove"
            Frm_Recordatorios.ListView1.Columns.Item(0).Text = "Num"
            Frm_Recordatorios.ListView1.Columns.Item(1).Text = "Start Date"
            Frm_Recordatorios.ListView1.Columns.Item(2).Text = "End Date"
            Frm_Recordatorios.ListView1.Columns.Item(3).Text = "Reminder"
        End If
    End Sub
    ''' <summary>
    ''' Only the exit item of Frm_Recordatorios1 is captioned. This routine writes to a different
    ''' object from lgj_frm_recordatprios, so each routine has to be called for its own screen.
    ''' </summary>
    Public Sub lgj_frm_recordatprios1()
        If idioma = "English" Then
            Frm_Recordatorios1.SalirToolStripMenuItem.Text = "Exit"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_reg: the title, the exit item, a Register menu item and two labels. Values
    ''' shown in other controls on that screen are left as they are.
    ''' </summary>
    Public Sub lgj_frm_registro()
        If idioma = "English" Then
            frm_reg.Text = "Register System"
            frm_reg.SalirToolStripMenuItem.Text = "Exit"
            frm_reg.RegistroToolStripMenuItem.Text = "Register"
            frm_reg.Label1.Text = "Serial System"
            frm_reg.Label3.Text = "The Register Belongs to:"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_rep_averia: the title, the date and client labels, the export check box, Accept
    ''' and the exit item. This routine and the next three share captions such as Start Date, End
    ''' Date, Excel Export and Accept, but each one writes only to its own screen.
    ''' </summary>
    Public Sub lgj_frm_rep_averia()
        If idioma = "English" Then
            Frm_rep_averia.Text = "Reports from Digital Board"
            Frm_rep_averia.Label1.Text = "Start Date"
            Frm_rep_averia.Label2.Text = "End Date"
            Frm_rep_averia.Label3.Text = "Client"
            Frm_rep_averia.CheckBox1.Text = "Excel Export"
            Frm_rep_averia.Button1.Text = "Accept"
            Frm_rep_averia.SalirToolStripMenuItem.Text = "Exit"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_rep_bit: the title, four date and time labels, the export check box, Accept and
    ''' the exit item.
    ''' </summary>
    Public Sub lgj_frm_rep_bit()
        If idioma = "English" Then
            frm_rep_bit.Text = "Binnacle Reports"
            frm_rep_bit.Label1.Text = "Start Date"
            frm_rep_bit.Label2.Text = "End Date"
            frm_rep_bit.Label3.Text = "Start Time"
            frm_rep_bit.Label4.Text = "End Time"
            frm_rep_bit.CheckBox1.Text = "Excel Export"
            frm_rep_bit.Button1.Text = "Accept"
            frm_rep_bit.SalirToolStripMenuItem.Text = "Exit"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_rep_log: the title, the exit item, four labels, the export check box and
    ''' Accept.
    ''' </summary>
    Public Sub lgj_frm_rep_log()
        If idioma = "English" Then
            Frm_rep_log.Text = "Operators Log Report"
            Frm_rep_log.SalirToolStripMenuItem.Text = "Exit"
            Frm_rep_log.Label1.Text = "Start Date"
            Frm_rep_log.Label2.Text = "End Date"
            Frm_rep_log.Label4.Text = "Account"
            Frm_rep_log.Label3.Text = "Client"
            Frm_rep_log.CheckBox1.Text = "Excel Export"
            Frm_rep_log.Button1.Text = "Accept"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_repf: the title, the exit item, eight labels, a group box, two check boxes and
    ''' Accept. GroupBox5 gets only its border caption. The controls inside it are not named here
    ''' and keep their own text.
    ''' </summary>
    Public Sub lgj_frm_repf()
        If idioma = "English" Then
            frm_repf.Text = "Alarm Event Report"
            frm_repf.SalirToolStripMenuItem.Text = "Exit"
            frm_repf.Label1.Text = "Start Date"
            frm_repf.Label2.Text = "End Date"
            frm_repf.Label3.Text = "Start Time"
            frm_repf.Label4.Text = "End Time"
            frm_repf.Label7.Text = "Account"
            frm_repf.Label5.Text = "Group"
            frm_repf.Label6.Text = "Client"
            frm_repf.Label8.Text = "Partitions"
            frm_repf.GroupBox5.Text = "Events"
            frm_repf.CheckBox1.Text = "Cyclical Report"
            frm_repf.CheckBox2.Text = "Excel Export"
            frm_repf.Button1.Text = "Accept"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_server: the title, the exit item and five labels for the connection fields. The
    ''' values in those fields, such as the port, are neither read nor written.
    ''' </summary>
    Public Sub lgj_frm_server()
        If idioma = "English" Then
            Frm_server.Text = "Mysql Server Settings"
            Frm_server.SalirToolStripMenuItem.Text = "Exit"
            Frm_server.Label1.Text = "Server Name"
            Frm_server.Label2.Text = "User"
            Frm_server.Label3.Text = "Password"
            Frm_server.Label4.Text = "Port"
            ' This window shows the language setting itself. Its captions follow idioma only as it
            ' was when this routine ran, not after the operator changes the selection.
            Frm_server.Label5.Text = "Language"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_sms: the title, four modem radio buttons, Save and Delete, three ListView1
    ''' headers, one ListView2 header, the exit item and two labels.
    ''' </summary>
    Public Sub lgj_frm_sms()
        If idioma = "English" Then
            frm_sms.Text = "Management Text Messages"
            frm_sms.RadioButton1.Text = "Modem 1"
            frm_sms.RadioButton2.Text = "Modem 2"
            frm_sms.RadioButton3.Text = "Modem 3"
            frm_sms.RadioButton4.Text = "Modem 4"
            frm_sms.Button1.Text = "Save"
            frm_sms.Button2.Text = "Delete"
            ' ListView1 needs three columns and ListView2 one. Labels 3 and 4 come after them and
            ' are skipped if either list is short.
            frm_sms.ListView1.Columns.Item(0).Text = "Id"
            frm_sms.ListView1.Columns.Item(1).Text = "Number"
            frm_sms.ListView1.Columns.Item(2).Text = "Reference"
            frm_sms.ListView2.Columns.Item(0).Text = "Type"
            frm_sms.SalirToolStripMenuItem.Text = "Exit"
            frm_sms.Label3.Text = "SMS Number"
            frm_sms.Label4.Text = "Reference"

        End If
    End Sub

    ''' <summary>
    ''' Captions Frm_App_Ext_Tipo: the title, the first header of ListView2 and the exit item. The
    ''' header line runs before the exit item, so if ListView2 has no columns, the exit item keeps
    ''' its Spanish text.
    ''' </summary>
    Public Sub lgj_frm_app_ext_tipo()
        If idioma = "English" Then
            Frm_App_Ext_Tipo.Text = "Management App External Types"
            Frm_App_Ext_Tipo.ListView2.Columns.Item(0).Text = "Type"
            Frm_App_Ext_Tipo.SalirToolStripMenuItem.Text = "Exit"

        End If
    End Sub

    ''' <summary>
    ''' Captions Frm_app_ext: the title, the Save button and the exit item.
    ''' </summary>
    Public Sub lgj_frm_app_ext()
        If idioma = "English" Then
            Frm_app_ext.Text = "Management App External"
            Frm_app_ext.Button1.Text = "Save"
            Frm_app_ext.SalirToolStripMenuItem.Text = "Exit"
        End If
    End Sub

    ''' <summary>
    ''' Captions frm_sms_group: the title, four modem radio buttons, Save and Delete, the first two
    ''' ListView1 headers, the ListView2 header and the exit item.
    ''' </summary>
    Public Sub lgj_frm_sms_group()
        If idioma = "English" Then
            frm_sms_group.Text = "Management Text Messages"
            frm_sms_group.RadioButton1.Text = "Modem 1"
            frm_sms_group.RadioButton2.Text = "Modem 2"
            frm_sms_group.RadioButton3.Text = "Modem 3"
            frm_sms_group.RadioButton4.Text = "Modem 4"
            frm_sms_group.Button1.Text = "Save"
            frm_sms_group.Button2.Text = "Delete"
            frm_sms_group.ListView1.Columns.Item(0).Text = "Id"
            frm_sms_group.ListView1.Columns.Item(1).Text = "Number"
            frm_sms.ListView1.Columns.Item(2).Text = "Reference"
            frm_sms_group.ListView2.Columns.Item(0).Text = "Type"
            frm_sms_group.SalirToolStripMenuItem.Text = "Exit"
            frm_sms.Label3.Text = "SMS Number"
            frm_sms.Label4.Text = "Reference"

        End If
    End Sub
    ''' <summary>
    ''' Captions frm_sms_tag_gprs: the title, four modem radio buttons, Save and Delete, the first
    ''' two ListView1 headers, the ListView2 header and the exit item.
    ''' </summary>
    Public Sub lgj_frm_sms_tag_gprs()
        If idioma = "English" Then
            frm_sms_tag_gprs.Text = "Management Text Messages"
            frm_sms_tag_gprs.RadioButton1.Text = "Modem 1"
            frm_sms_tag_gprs.RadioButton2.Text = "Modem 2"
            frm_sms_tag_gprs.RadioButton3.Text = "Modem 3"
            frm_sms_tag_gprs.RadioButton4.Text = "Modem 4"
            frm_sms_tag_gprs.Button1.Text = "Save"
            frm_sms_tag_gprs.Button2.Text = "Delete"
            frm_sms_tag_gprs.ListView1.Columns.Item(0).Text = "Id"
            frm_sms_tag_gprs.ListView1.Columns.Item(1).Text = "Number"
            frm_sms.ListView1.Columns.Item(2).Text = "Reference"
            frm_sms_tag_gprs.ListView2.Columns.Item(0).Text = "Type"
            frm_sms_tag_gprs.SalirToolStripMenuItem.Text = "Exit"
            frm_sms.Label3.Text = "SMS Number"
            frm_sms.Label4.Text = "Reference"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_smtp: the title, the exit item and seven labels for the mail server fields.
    ''' Only labels change; the server, port and credential values in the fields stay as entered.
    ''' </summary>
    Public Sub lgj_frm_smtp()
        If idioma = "English" Then
            Frm_smtp.Text = "SMTP Server Configuration Email"
            Frm_smtp.SalirToolStripMenuItem.Text = "Exit"
            Frm_smtp.Label1.Text = "SMTP Server"
            Frm_smtp.Label2.Text = "Port"
            Frm_smtp.Label3.Text = "User"
            Frm_smtp.Label4.Text = "Password"
            Frm_smtp.Label5.Text = "Mail Address"
            Frm_smtp.Label6.Text = "Comapany"
            Frm_smtp.Label7.Text = "Message"
            ' Caption only. This does not turn TLS on or off.
            Frm_smtp.CheckBox1.Text = "TLS Security"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_tabla: the title, the exit item, the copy-table menu item, seven labels, four
    ''' check boxes, and Save and Delete.
    ''' </summary>
    Public Sub lgj_frm_tabla()
        If idioma = "English" Then
            frm_tabla.Text = "Event Table"
            frm_tabla.SalirToolStripMenuItem.Text = "Exit"
            frm_tabla.CopiarTablaToolStripMenuItem.Text = "Copy Table"
            frm_tabla.Label1.Text = "Table"
            frm_tabla.Label2.Text = "Name"
            frm_tabla.Label3.Text = "Code"
            frm_tabla.Label4.Text = "Description"
            frm_tabla.Label5.Text = "Type"
            frm_tabla.Label6.Text = "Priority"
            frm_tabla.Label8.Text = "Process"
            frm_tabla.CheckBox1.Text = "None Process"
            frm_tabla.CheckBox3.Text = "Open"
            frm_tabla.CheckBox4.Text = "Close"
            ' These check box captions describe event-table options. Their checked state is not
            ' touched here.
            frm_tabla.CheckBox5.Text = "Does Not Search Zone"
            frm_tabla.Button1.Text = "Save"
            frm_tabla.Button2.Text = "Delete"
        End If
    End Sub
    ''' <summary>
    ''' Captions Frm_tecnicos: the title, the exit item, four labels, Save and Delete, and five list
    ''' headers with indexes 0 to 4. The header order is Name, Phone, Company, Mail, while the label
    ''' order is Name, Phone, Mail, Company, so each header caption follows its column position, not
    ''' the label beside it.
    ''' </summary>
    Public Sub lgj_frm_tecnicos()
        If idioma = "English" Then
            Frm_tecnicos.Text = "Technical"
            Frm_tecnicos.SalirToolStripMenuItem.Text = "Exit"
            Frm_tecnicos.Label1.Text = "Name"
            Frm_tecnicos.Label2.Text = "Phone"
            Frm_tecnicos.Label3.Text = "Mail"
            Frm_tecnicos.Label4.Text = "Company"
            Frm_tecnicos.Button1.Text = "Save"
            Frm_tecnicos.Button2.Text = "Delete"
            Frm_tecnicos.ListView1.Columns.Item(0).Text = "Name"
            Frm_tecnicos.ListView1.Columns.Item(1).Text = "Phone"
            Frm_tecnicos.ListView1.Columns.Item(2).Text = "Company"
            Frm_tecnicos.ListView1.Columns.Item(3).Text = "Mail"
            Frm_tecnicos.ListView1.Columns.Item(4).Text = "Id"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_usr: the title, the exit and copy menu items, nine labels, and Save and Delete.
    ''' </summary>
    Public Sub lgj_frm_usr()
        If idioma = "English" Then
            frm_usr.Text = "Users"
            frm_usr.SalirToolStripMenuItem.Text = "Exit"
            ' Menu item caption only. The copy action itself is not affected.
            frm_usr.CopiarUsuariosToolStripMenuItem.Text = "Users Copy"
            frm_usr.Label4.Text = "Number"
            frm_usr.Label5.Text = "Name"
            frm_usr.Label6.Text = "Address"
            frm_usr.Label7.Text = "Phone 1"
            frm_usr.Label8.Text = "Title Phone 1"
            frm_usr.Label9.Text = "Phone 2"
            frm_usr.Label10.Text = "Title Phone 2"
            frm_usr.Label11.Text = "Keyword"
            frm_usr.Label12.Text = "Key"
            frm_usr.Button1.Text = "Save"
            frm_usr.Button2.Text = "Delete"
        End If
    End Sub
    ''' <summary>
    ''' Captions frm_zonas: the title, the exit item, a copy menu item, two labels, and Save and
    ''' Delete.
    ''' </summary>
    Public Sub lgj_frm_zonas()
        If idioma = "English" Then
            frm_zonas.Text = "Zones"
            frm_zonas.SalirToolStripMenuItem.Text = "Exit"
            frm_zonas.CopiarUsuariosToolStripMenuItem.Text = "Zones Copy"
            frm_zonas.Label3.Text = "Zone"
            frm_zonas.Label4.Text = "Description"
            frm_zonas.Button1.Text = "Save"
            frm_zonas.Button2.Text = "Delete"
        End If
    End Sub
    ''' <summary>
    ''' Captions the main monitoring window in four groups: twenty-two menu items, six labels and
    ''' two buttons, seven event-list headers, and the filter controls.
    ''' </summary>
    Public Sub lgj_frmmon()
        If idioma = "English" Then
            ' Main monitoring window. Only the menu items listed here change. Any other item in
            ' the same menus keeps its designer text.
            Frmmon.ArchivoToolStripMenuItem.Text = "File"
            ' None of these English menu captions contains an ampersand, so none of these items
            ' gets an Alt access key from its caption.
            Frmmon.CambioDeOperadorToolStripMenuItem.Text = "Change of Operator"
            Frmmon.SalirToolStripMenuItem.Text = "Exit"
            Frmmon.BitácoraToolStripMenuItem.Text = "Binnacle"
            Frmmon.BitácoraDeNovedadesToolStripMenuItem.Text = "Newness Binnacle"
            Frmmon.PizarraDigitalToolStripMenuItem.Text = "Digital Board"
            Frmmon.AdministrarCuentasToolStripMenuItem.Text = "Account Manager"
            Frmmon.BastonesGPRSEBSToolStripMenuItem.Text = "GPRS SingleStick"
            Frmmon.AdministradorDeClientesToolStripMenuItem.Text = "Clients Manager"
            Frmmon.DesactivarCuentasToolStripMenuItem.Text = "Deactivate Account"
            Frmmon.EstadoDeCuentasToolStripMenuItem.Text = "Statement of Accounts"
            Frmmon.UltimosHistoricosDeLasCuentasToolStripMenuItem.Text = "Last Historical Accounts"
            Frmmon.ConfiguraciónToolStripMenuItem.Text = "Configuration"
            Frmmon.TablasDeEventosToolStripMenuItem.Text = "Event Table"
            Frmmon.MiscelaneasToolStripMenuItem.Text = "Miscellaneous"
            Frmmon.OToolStripMenuItem.Text = "Operators"
            Frmmon.CorreoElectronicotoolstripmenuitem.Text = "Email"
            Frmmon.PuertrodeToolStripMenuItem.Text = "Reception Ports"
            Frmmon.ReportesToolStripMenuItem.Text = "Reports"
            Frmmon.MonitoreoDeAlarmasToolStripMenuItem.Text = "Alarm Monitoring"
            Frmmon.ReportesDeBitácoraToolStripMenuItem.Text = "Binnale Reports"
            Frmmon.BuscarUsuariosToolStripMenuItem.Text = "User Search"

            ' The labels below are captions set once. Any label on this window whose text is
            ' overwritten at run time would lose the English caption set here.
            Frmmon.Label5.Text = "Date"
            Frmmon.Label6.Text = "Time"
            Frmmon.Label7.Text = "Opr:"
            Frmmon.Label8.Text = "Name"

            Frmmon.Label9.Text = "Pending Events"
            Frmmon.Label11.Text = "Active Stations"
            Frmmon.Button2.Text = "Hide Stations"
            Frmmon.Button1.Text = "Mosaic View"

            ' Columns 0 and 5 of the event list are not renamed and keep the text set in the
            ' designer. Index 8 is the highest used, so the list needs at least nine columns.
            Frmmon.ListView1.Columns.Item(1).Text = "Time"
            Frmmon.ListView1.Columns.Item(2).Text = "Account"
            Frmmon.ListView1.Columns.Item(3).Text = "Client Name"
            Frmmon.ListView1.Columns.Item(4).Text = "Partition"

            Frmmon.ListView1.Columns.Item(6).Text = "Code"
            Frmmon.ListView1.Columns.Item(7).Text = "Type"
            Frmmon.ListView1.Columns.Item(8).Text = "Description"

            ' Runs last in this routine, so an exception on a missing list column above leaves
            ' these filter controls in Spanish.
            Frmmon.CheckBox1.Text = "Include Pending"
            Frmmon.GroupBox2.Text = "types"
            Frmmon.GroupBox3.Text = "types"
            Frmmon.Button4.Text = "Filter"
            Frmmon.Button5.Text = "Filter Now"
            Frmmon.Button6.Text = "Process Events"

        End If
    End Sub
    ''' <summary>
    ''' Captions frm_whats: the title, Save and Delete, three ListView1 headers, one ListView2
    ''' header, the exit item and two labels. The title ends with a space, which is kept in the
    ''' caption.
    ''' </summary>
    Public Sub lgj_frm_whats()
        If idioma = "English" Then
            frm_whats.Text = "Management Telegram Text Messages "
            frm_whats.Button1.Text = "Save"
            frm_whats.Button2.Text = "Delete"
            ' Same list layout as the text-message screens: three columns in ListView1 and one in
            ' ListView2, by position.
            frm_whats.ListView1.Columns.Item(0).Text = "Id"
            frm_whats.ListView1.Columns.Item(1).Text = "Number"
            frm_whats.ListView1.Columns.Item(2).Text = "Reference"
            frm_whats.ListView2.Columns.Item(0).Text = "Type"
            frm_whats.SalirToolStripMenuItem.Text = "Exit"
            frm_whats.Label3.Text = "Telegram Number"
            frm_whats.Label4.Text = "Reference"

        End If
    End Sub
    ''' <summary>
    ''' Uses the same captions as frm_whats, written to frm_whats_group. Its lists need the same
    ''' column counts, three and one.
    ''' </summary>
    Public Sub lgj_frm_whats_group()
        If idioma = "English" Then
            frm_whats_group.Text = "Management Telegram Text Messages "
            frm_whats_group.Button1.Text = "Save"
            frm_whats_group.Button2.Text = "Delete"
            frm_whats_group.ListView1.Columns.Item(0).Text = "Id"
            frm_whats_group.ListView1.Columns.Item(1).Text = "Number"
            frm_whats_group.ListView1.Columns.Item(2).Text = "Reference"
            frm_whats_group.ListView2.Columns.Item(0).Text = "Type"
            frm_whats_group.SalirToolStripMenuItem.Text = "Exit"
            frm_whats_group.Label3.Text = "Telegram Number"
            frm_whats_group.Label4.Text = "Reference"

        End If
    End Sub
    ''' <summary>
    ''' Uses the same captions again, for frm_whats_tag_gprs. These three routines are independent,
    ''' so a control added to one of these screens needs a line in that screen's routine only.
    ''' </summary>
    Public Sub lgj_frm_whats_tag_gprs()
        If idioma = "English" Then
            frm_whats_tag_gprs.Text = "Management Telegram Text Messages "
            frm_whats_tag_gprs.Button1.Text = "Save"
            frm_whats_tag_gprs.Button2.Text = "Delete"
            frm_whats_tag_gprs.ListView1.Columns.Item(0).Text = "Id"
            frm_whats_tag_gprs.ListView1.Columns.Item(1).Text = "Number"
            frm_whats_tag_gprs.ListView1.Columns.Item(2).Text = "Reference"
            frm_whats_tag_gprs.ListView2.Columns.Item(0).Text = "Type"
            frm_whats_tag_gprs.SalirToolStripMenuItem.Text = "Exit"
            frm_whats_tag_gprs.Label3.Text = "Telegram Number"
            frm_whats_tag_gprs.Label4.Text = "Reference"

        End If
    End Sub
End Class
