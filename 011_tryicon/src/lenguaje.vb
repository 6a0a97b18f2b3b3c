''' <summary>
''' Translates the captions of three forms to English when the global idioma equals "English"; any
''' other value leaves the captions the forms were designed with. Each method sets the captions of
''' one form (frm_acceso_web, Frm_cuentas or Frm_pri) through the form's default instance, so the
''' method has to run after that form's controls and columns exist.
''' </summary>
Public Class lenguaje

    Public Sub lgj_frm_accesso_web()
        If idioma = "English" Then
            frm_acceso_web.Text = "Web Access Management"
            frm_acceso_web.Button1.Text = "Save"
            frm_acceso_web.Button2.Text = "Delete"
            frm_acceso_web.ListView1.Columns(0).Text = "Account"
            frm_acceso_web.ListView1.Columns(1).Text = "Id"
            frm_acceso_web.ListView1.Columns(2).Text = "Client"
            ' Only the first column of ListView2 gets a new caption.
            frm_acceso_web.ListView2.Columns(0).Text = "Type"
            frm_acceso_web.SalirToolStripMenuItem.Text = "Exit"
        End If
    End Sub
    Public Sub gj_frm_cuentas()
        If idioma = "English" Then
            Frm_cuentas.Text = "Web Access Accounts"
            Frm_cuentas.ListView1.Columns(0).Text = "Id"
            Frm_cuentas.ListView1.Columns(1).Text = "User"
            Frm_cuentas.ListView1.Columns(2).Text = "Name"
            Frm_cuentas.ListView1.Columns(3).Text = "Mail"
            Frm_cuentas.SalirToolStripMenuItem.Text = "Exit"
        End If
    End Sub
    Public Sub lgj_frm_pri()
        If idioma = "English" Then
            Frm_pri.Label1.Text = "Customers Configure Web Access"
            Frm_pri.Button1.Text = "Assign"
            Frm_pri.Button2.Text = "Delete"
            Frm_pri.ListView1.Columns(0).Text = "Name"
            Frm_pri.ListView1.Columns(1).Text = "Last Name"
            Frm_pri.ListView1.Columns(2).Text = "Company"
            Frm_pri.ListView1.Columns(3).Text = "Charge"
            Frm_pri.ListView1.Columns(4).Text = "User"
            Frm_pri.ListView1.Columns(5).Text = "Mail"
            Frm_pri.ListView1.Columns(6).Text = "Phone 1"
            Frm_pri.ListView1.Columns(7).Text = "Phone 2"
            ' Column 8 is not assigned here, so it keeps its designed caption.
            Frm_pri.ListView1.Columns(9).Text = "Comment"
        End If
    End Sub
End Class
