' Builds the receiver-control branch of the tray icon's context menu. It holds Start, Stop and
' State, then ten receiver submenus, then a Serial submenu that holds eight more receiver
' submenus, and each receiver offers State, Start, Message and Review. Every item except the top
' entry is kept in a Form1 field that is filled only while it is Nothing, so the items outlive the
' call and carry the Click, DropDownOpened and DropDownClosed handler methods wired here. Each
' label is chosen from idioma once, when its item is made. NotifyIcon1.ContextMenuStrip must exist
' before the call, because the entry is appended to it however the build ends.
Imports System.ServiceProcess

Imports System.Net.Sockets
Imports ADODB

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds the "Receiver Tellatra Service" entry of the tray menu. It holds one submenu per
    ''' receiver. Each field is created only while it is Nothing, so a field built by an earlier
    ''' call is reused, and it stays under the parent it was first added to.
    ''' </summary>
    Private Sub crear_menu_receiber()
        ' This top item is new on every call, unlike the receiver fields below. When all fields
        ' are already set, every guard skips and this item gets no children of its own.
        Dim item_receivers As New ToolStripMenuItem


        ' One Try covers every block. An exception in any block skips all the receivers after it,
        ' not just the one that failed.
        Try



            ' Only the exact value "English" gives English text. Any other value, Nothing
            ' included, gives Spanish. The same test sets every label below, so idioma must be set
            ' before this runs. Changing it later does not relabel items that already exist.
            If idioma = "English" Then
                ' Only this call's local item gets this label. The Finally block appends the local
                ' item whether or not any child was added, so each call puts one more entry with
                ' this text into the tray menu. Only the entry from the call that created the
                ' fields holds the receiver items.
                item_receivers.Text = "Receiver Tellatra Service"
            Else
                ' Values such as "Spanish", an empty string, or "English " with a trailing space
                ' all reach this branch, because the test is a whole-string equality with one
                ' exact value.
                item_receivers.Text = "Servicio Receiber Tellatra"
            End If


            ' Items appear in the order they are added. Start, Stop and State come first here,
            ' ahead of all the receiver submenus.
            If menu_receiber_start Is Nothing Then
                ' The new item goes into the shared field first, so the field and the menu refer
                ' to the same object. Code elsewhere in Form1 that uses menu_receiber_start
                ' reaches the item the user sees.
                menu_receiber_start = New ToolStripMenuItem()
                ' Each item reads idioma on its own. With idioma = "English" the top-level trio
                ' reads Start, Stop, State. With any other value it reads Iniciar, Detener,
                ' Estado.
                If idioma = "English" Then
                    menu_receiber_start.Text = "Start"
                Else
                    menu_receiber_start.Text = "Iniciar"
                End If
                ' DropDownItems.Add appends. On a first full build the top item's children end up
                ' as: index 0 Start, 1 Stop, 2 State, 3 to 12 the ten receivers from IP1 to Power
                ' Manage, and 13 Serial, fourteen in all.
                item_receivers.DropDownItems.Add(menu_receiber_start)
                ' The handler is attached inside the guard, so it is attached once, when the item
                ' is created.
                AddHandler menu_receiber_start.Click, AddressOf start_receiber_click
            End If


            ' Stop exists only at this top level. The per-receiver submenus below offer Start,
            ' Message and Review, but no Stop.
            If menu_receiber_stop Is Nothing Then
                ' Each top-level guard is separate. If menu_receiber_stop were Nothing while
                ' menu_receiber_start was set, Stop alone would be created and land in this call's
                ' new top item, apart from the Start item held by an earlier one.
                menu_receiber_stop = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_stop.Text = "Stop"
                Else
                    menu_receiber_stop.Text = "Detener"
                End If
                item_receivers.DropDownItems.Add(menu_receiber_stop)
                ' This line is inside the guard, so a later call that finds Stop already set
                ' attaches nothing more. One click on Stop runs stop_receiber_click exactly once,
                ' however often the menu was rebuilt.
                AddHandler menu_receiber_stop.Click, AddressOf stop_receiber_click
            End If


            ' No Click handler is attached to State here, unlike Start and Stop.
            If menu_receiber_status Is Nothing Then
                ' State gets its text here and nothing else in this method writes to it again. Any
                ' later change to what it shows has to come from other code that reaches it
                ' through menu_receiber_status.
                menu_receiber_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_status.Text = "State"
                Else
                    menu_receiber_status.Text = "Estado"
                End If
                ' On a first build State lands at index 2. It is the last of the three plain items
                ' before the receiver submenus begin.
                item_receivers.DropDownItems.Add(menu_receiber_status)
            End If
            ' This handler goes on the new local item, so each item gets exactly one, even across
            ' repeated calls.
            AddHandler item_receivers.DropDownOpened, AddressOf menu_receiber_opnened



            ' The receiver names are fixed English text in both languages. Only the items inside
            ' each submenu follow idioma.
            If menu_receiber_ip1 Is Nothing Then
                ' A receiver item becomes a submenu only because children are added to its
                ' DropDownItems below. Its own Text stays fixed, and no Click handler is attached
                ' to it here.
                menu_receiber_ip1 = New ToolStripMenuItem()
                menu_receiber_ip1.Text = "Receiver IP1"
                ' IP1 goes in at index 3 of the top item on a first full build.
                item_receivers.DropDownItems.Add(menu_receiber_ip1)
            End If
            ' Each child is checked apart from its parent. If the parent field is already set but
            ' this one is Nothing, the new item is added to the existing parent.
            If menu_receiber_ip1_status Is Nothing Then
                ' This child is the first one IP1 receives. On a first build State is index 0 of
                ' that submenu, then Start 1, Message 2 and Review 3.
                menu_receiber_ip1_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    ' Receiver State items use the same "State" and "Estado" pair as the top-level
                    ' State item, so the two are told apart only by where they sit in the menu.
                    menu_receiber_ip1_status.Text = "State"
                Else
                    menu_receiber_ip1_status.Text = "Estado"
                End If
                ' This line needs menu_receiber_ip1 to be set, and the IP1 block above guarantees
                ' that, so it must stay first. If that block came after this one, the first call
                ' would raise a null reference here, the Catch would show its message, and every
                ' later receiver would be skipped.
                menu_receiber_ip1.DropDownItems.Add(menu_receiber_ip1_status)
            End If
            ' Inside each receiver submenu the order is State, Start, Message, Review. Only the
            ' last three get Click handlers.
            If menu_receiber_ip1_start Is Nothing Then
                ' Position in the submenu follows creation order, not the order of this code. If
                ' Start were Nothing while IP1 already held State, Message and Review, the new
                ' Start would be appended after them at index 3 instead of 1.
                menu_receiber_ip1_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ip1_start.Text = "Start"
                Else
                    menu_receiber_ip1_start.Text = "Iniciar"
                End If
                menu_receiber_ip1.DropDownItems.Add(menu_receiber_ip1_start)
                ' The Click handler is attached once per created item, so clicking IP1's Start
                ' runs start_receiber_ip1_click once. It is a separate method from the top-level
                ' start_receiber_click.
                AddHandler menu_receiber_ip1_start.Click, AddressOf start_receiber_ip1_click
            End If
            If menu_receiber_ip1_mensaje Is Nothing Then
                menu_receiber_ip1_mensaje = New ToolStripMenuItem()
                ' With idioma other than "English", IP1's submenu reads Estado, Iniciar, Mensaje,
                ' Revisar, while its own name stays "Receiver IP1".
                If idioma = "English" Then
                    menu_receiber_ip1_mensaje.Text = "Message"
                Else
                    menu_receiber_ip1_mensaje.Text = "Mensaje"
                End If
                menu_receiber_ip1.DropDownItems.Add(menu_receiber_ip1_mensaje)
                ' AddressOf must name an existing method when this compiles, so renaming
                ' mensaje_receiber_ip1_click means updating this line in the same change.
                AddHandler menu_receiber_ip1_mensaje.Click, AddressOf mensaje_receiber_ip1_click
            End If
            ' Review is appended last, after State, Start and Message, and gets the third Click
            ' handler of the IP1 submenu.
            If menu_receiber_ip1_revisar Is Nothing Then
                menu_receiber_ip1_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ip1_revisar.Text = "Review"
                Else
                    menu_receiber_ip1_revisar.Text = "Revisar"
                End If
                menu_receiber_ip1.DropDownItems.Add(menu_receiber_ip1_revisar)
                AddHandler menu_receiber_ip1_revisar.Click, AddressOf revisar_receiber_ip1_click
            End If
            ' These two lines sit outside the Is Nothing guards, so they run on every call. Each
            ' call adds one more handler to the same menu_receiber_ip1. A handler runs once per
            ' time it was added when the submenu opens or closes.
            AddHandler menu_receiber_ip1.DropDownOpened, AddressOf menu_receiber_ip1_opnened
            ' Worked count: after three calls IP1 carries three copies of each handler. One open
            ' of the submenu runs menu_receiber_ip1_opnened three times, and one close runs
            ' menu_receiber_ip1_closed three times.
            AddHandler menu_receiber_ip1.DropDownClosed, AddressOf menu_receiber_ip1_closed


            'receiber ip2

            If menu_receiber_ip2 Is Nothing Then
                ' IP2 keeps the IP1 layout: State with no Click handler, then Start, Message and
                ' Review with one handler each.
                menu_receiber_ip2 = New ToolStripMenuItem()
                ' IP2 is a sibling of IP1 in the top item, at index 4 on a first build. Its label
                ' is fixed, like IP1's.
                menu_receiber_ip2.Text = "Receiver IP2"
                item_receivers.DropDownItems.Add(menu_receiber_ip2)
            End If
            ' IP2's children check only their own fields, so each one is added to
            ' menu_receiber_ip2 as it stands now. The block just above has made sure that field is
            ' set.
            If menu_receiber_ip2_status Is Nothing Then
                menu_receiber_ip2_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ip2_status.Text = "State"
                Else
                    menu_receiber_ip2_status.Text = "Estado"
                End If
                ' If menu_receiber_ip2 already held items from an earlier call, a newly created
                ' State would go after them rather than at index 0.
                menu_receiber_ip2.DropDownItems.Add(menu_receiber_ip2_status)
            End If
            If menu_receiber_ip2_start Is Nothing Then
                menu_receiber_ip2_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ip2_start.Text = "Start"
                Else
                    menu_receiber_ip2_start.Text = "Iniciar"
                End If
                menu_receiber_ip2.DropDownItems.Add(menu_receiber_ip2_start)
                ' The IP2 items are wired only to handlers named with ip2, never to the IP1
                ' methods, so each receiver's actions stay apart.
                AddHandler menu_receiber_ip2_start.Click, AddressOf start_receiber_ip2_click
            End If
            If menu_receiber_ip2_mensaje Is Nothing Then
                menu_receiber_ip2_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ip2_mensaje.Text = "Message"
                Else
                    menu_receiber_ip2_mensaje.Text = "Mensaje"
                End If
                menu_receiber_ip2.DropDownItems.Add(menu_receiber_ip2_mensaje)
                AddHandler menu_receiber_ip2_mensaje.Click, AddressOf mensaje_receiber_ip2_click
            End If
            If menu_receiber_ip2_revisar Is Nothing Then
                menu_receiber_ip2_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ip2_revisar.Text = "Review"
                Else
                    menu_receiber_ip2_revisar.Text = "Revisar"
                End If
                menu_receiber_ip2.DropDownItems.Add(menu_receiber_ip2_revisar)
                ' Review is the last IP2 item, at index 3 of its submenu on a first build.
                AddHandler menu_receiber_ip2_revisar.Click, AddressOf revisar_receiber_ip2_click
            End If
            ' As with IP1, these run on every call and add one more handler each time.
            AddHandler menu_receiber_ip2.DropDownOpened, AddressOf menu_receiber_ip2_opnened
            ' On a repeat call where all IP2 fields were already set, these two lines are the only
            ' IP2 lines that do anything.
            AddHandler menu_receiber_ip2.DropDownClosed, AddressOf menu_receiber_ip2_closed

            'receiber ip3
            If menu_receiber_ip3 Is Nothing Then
                ' IP3 keeps the same layout and handler pattern as IP1 and IP2.
                menu_receiber_ip3 = New ToolStripMenuItem()
                ' IP3 sits at index 5 of the top item on a first build, the last of the three IP
                ' receivers.
                menu_receiber_ip3.Text = "Receiver IP3"
                item_receivers.DropDownItems.Add(menu_receiber_ip3)
            End If
            If menu_receiber_ip3_status Is Nothing Then
                menu_receiber_ip3_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ip3_status.Text = "State"
                Else
                    menu_receiber_ip3_status.Text = "Estado"
                End If
                ' State is added with no Click handler, so nothing in this method reacts to a
                ' click on IP3's State.
                menu_receiber_ip3.DropDownItems.Add(menu_receiber_ip3_status)
            End If
            If menu_receiber_ip3_start Is Nothing Then
                menu_receiber_ip3_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ip3_start.Text = "Start"
                Else
                    menu_receiber_ip3_start.Text = "Iniciar"
                End If
                menu_receiber_ip3.DropDownItems.Add(menu_receiber_ip3_start)
                AddHandler menu_receiber_ip3_start.Click, AddressOf start_receiber_ip3_click
            End If
            If menu_receiber_ip3_mensaje Is Nothing Then
                menu_receiber_ip3_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ip3_mensaje.Text = "Message"
                Else
                    menu_receiber_ip3_mensaje.Text = "Mensaje"
                End If
                menu_receiber_ip3.DropDownItems.Add(menu_receiber_ip3_mensaje)
                AddHandler menu_receiber_ip3_mensaje.Click, AddressOf mensaje_receiber_ip3_click
            End If
            If menu_receiber_ip3_revisar Is Nothing Then
                menu_receiber_ip3_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ip3_revisar.Text = "Review"
                Else
                    menu_receiber_ip3_revisar.Text = "Revisar"
                End If
                menu_receiber_ip3.DropDownItems.Add(menu_receiber_ip3_revisar)
                AddHandler menu_receiber_ip3_revisar.Click, AddressOf revisar_receiber_ip3_click
            End If
            ' These run on every call, as for the other IP receivers.
            AddHandler menu_receiber_ip3.DropDownOpened, AddressOf menu_receiber_ip3_opnened
            ' After IP3, a first build's top item holds six entries: Start, Stop, State and the
            ' three IP receivers, at indexes 0 to 5.
            AddHandler menu_receiber_ip3.DropDownClosed, AddressOf menu_receiber_ip3_closed


            'receiber risco
            If menu_receiber_risco Is Nothing Then
                ' Risco, SIA, Netio and Ajax follow the IP pattern, including both DropDownOpened
                ' and DropDownClosed handlers.
                menu_receiber_risco = New ToolStripMenuItem()
                ' Risco goes in at index 6 of the top item on a first build.
                menu_receiber_risco.Text = "Receiver Risco"
                item_receivers.DropDownItems.Add(menu_receiber_risco)
            End If
            If menu_receiber_risco_status Is Nothing Then
                menu_receiber_risco_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_risco_status.Text = "State"
                Else
                    menu_receiber_risco_status.Text = "Estado"
                End If
                ' Risco's State is index 0 of its submenu. Like every receiver State built here,
                ' it gets no Click handler.
                menu_receiber_risco.DropDownItems.Add(menu_receiber_risco_status)
            End If
            If menu_receiber_risco_start Is Nothing Then
                menu_receiber_risco_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_risco_start.Text = "Start"
                Else
                    menu_receiber_risco_start.Text = "Iniciar"
                End If
                menu_receiber_risco.DropDownItems.Add(menu_receiber_risco_start)
                AddHandler menu_receiber_risco_start.Click, AddressOf start_receiber_risco_click
            End If
            If menu_receiber_risco_mensaje Is Nothing Then
                menu_receiber_risco_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_risco_mensaje.Text = "Message"
                Else
                    menu_receiber_risco_mensaje.Text = "Mensaje"
                End If
                menu_receiber_risco.DropDownItems.Add(menu_receiber_risco_mensaje)
                ' The handler is bound to the object just created, not to the field. If the field
                ' later pointed to a different item, the new item would need its own handler, and
                ' this one would keep firing for the old object.
                AddHandler menu_receiber_risco_mensaje.Click, AddressOf mensaje_receiber_risco_click
            End If
            If menu_receiber_risco_revisar Is Nothing Then
                menu_receiber_risco_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_risco_revisar.Text = "Review"
                Else
                    menu_receiber_risco_revisar.Text = "Revisar"
                End If
                menu_receiber_risco.DropDownItems.Add(menu_receiber_risco_revisar)
                AddHandler menu_receiber_risco_revisar.Click, AddressOf revisar_receiber_risco_click
            End If
            ' These run on every call, like the IP handlers, so repeated calls stack handlers on
            ' menu_receiber_risco.
            AddHandler menu_receiber_risco.DropDownOpened, AddressOf menu_receiber_risco_opnened
            ' Worked count: after the method has run twice, one open of the Risco submenu runs
            ' menu_receiber_risco_opnened twice and one close runs menu_receiber_risco_closed
            ' twice.
            AddHandler menu_receiber_risco.DropDownClosed, AddressOf menu_receiber_risco_closed

            'receiber SIA

            If menu_receiber_sia Is Nothing Then
                menu_receiber_sia = New ToolStripMenuItem()
                ' SIA's label is the fixed "Receiver SIA" in both languages. It lands at index 7
                ' of the top item on a first build.
                menu_receiber_sia.Text = "Receiver SIA"
                item_receivers.DropDownItems.Add(menu_receiber_sia)
            End If
            If menu_receiber_sia_status Is Nothing Then
                menu_receiber_sia_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_sia_status.Text = "State"
                Else
                    menu_receiber_sia_status.Text = "Estado"
                End If
                ' Partial-build example: if a line in the SIA block threw, IP1 to Risco would be
                ' complete, SIA might hold only some of its items, and Netio onward would stay
                ' Nothing. The next call would add the missing SIA children to the existing SIA
                ' item. It would put Netio onward into that call's new top entry, splitting the
                ' receivers between two entries.
                menu_receiber_sia.DropDownItems.Add(menu_receiber_sia_status)
            End If
            If menu_receiber_sia_start Is Nothing Then
                menu_receiber_sia_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_sia_start.Text = "Start"
                Else
                    menu_receiber_sia_start.Text = "Iniciar"
                End If
                menu_receiber_sia.DropDownItems.Add(menu_receiber_sia_start)
                AddHandler menu_receiber_sia_start.Click, AddressOf start_receiber_sia_click
            End If
            If menu_receiber_sia_mensaje Is Nothing Then
                menu_receiber_sia_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_sia_mensaje.Text = "Message"
                Else
                    menu_receiber_sia_mensaje.Text = "Mensaje"
                End If
                menu_receiber_sia.DropDownItems.Add(menu_receiber_sia_mensaje)
                AddHandler menu_receiber_sia_mensaje.Click, AddressOf mensaje_receiber_sia_click
            End If
            If menu_receiber_sia_revisar Is Nothing Then
                menu_receiber_sia_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_sia_revisar.Text = "Review"
                Else
                    menu_receiber_sia_revisar.Text = "Revisar"
                End If
                menu_receiber_sia.DropDownItems.Add(menu_receiber_sia_revisar)
                AddHandler menu_receiber_sia_revisar.Click, AddressOf revisar_receiber_sia_click
            End If
            ' Attached on every call, as for Risco.
            AddHandler menu_receiber_sia.DropDownOpened, AddressOf menu_receiber_sia_opnened
            ' These SIA handlers are added again even on a call that builds nothing new for SIA.
            AddHandler menu_receiber_sia.DropDownClosed, AddressOf menu_receiber_sia_closed

            'receiber Netio
            If menu_receiber_netio Is Nothing Then
                menu_receiber_netio = New ToolStripMenuItem()
                ' Netio lands at index 8 of the top item on a first build.
                menu_receiber_netio.Text = "Receiver Netio"
                item_receivers.DropDownItems.Add(menu_receiber_netio)
            End If
            If menu_receiber_netio_status Is Nothing Then
                menu_receiber_netio_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_netio_status.Text = "State"
                Else
                    menu_receiber_netio_status.Text = "Estado"
                End If
                menu_receiber_netio.DropDownItems.Add(menu_receiber_netio_status)
            End If
            If menu_receiber_netio_start Is Nothing Then
                menu_receiber_netio_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_netio_start.Text = "Start"
                Else
                    menu_receiber_netio_start.Text = "Iniciar"
                End If
                menu_receiber_netio.DropDownItems.Add(menu_receiber_netio_start)
                AddHandler menu_receiber_netio_start.Click, AddressOf start_receiber_netio_click
            End If
            If menu_receiber_netio_mensaje Is Nothing Then
                menu_receiber_netio_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_netio_mensaje.Text = "Message"
                Else
                    menu_receiber_netio_mensaje.Text = "Mensaje"
                End If
                menu_receiber_netio.DropDownItems.Add(menu_receiber_netio_mensaje)
                AddHandler menu_receiber_netio_mensaje.Click, AddressOf mensaje_receiber_netio_click
            End If
            If menu_receiber_netio_revisar Is Nothing Then
                menu_receiber_netio_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_netio_revisar.Text = "Review"
                Else
                    menu_receiber_netio_revisar.Text = "Revisar"
                End If
                menu_receiber_netio.DropDownItems.Add(menu_receiber_netio_revisar)
                AddHandler menu_receiber_netio_revisar.Click, AddressOf revisar_receiber_netio_click
            End If
            ' Attached on every call, as for Risco and SIA.
            AddHandler menu_receiber_netio.DropDownOpened, AddressOf menu_receiber_netio_opnened
            ' Netio follows the same count rule as the receivers above: each call adds one more
            ' copy of each of these two handlers.
            AddHandler menu_receiber_netio.DropDownClosed, AddressOf menu_receiber_netio_closed

            'receiber Ajax
            If menu_receiber_ajax Is Nothing Then
                menu_receiber_ajax = New ToolStripMenuItem()
                ' Ajax is index 9 on a first build, the last receiver with both Opened and Closed
                ' handlers before the Ademco entries.
                menu_receiber_ajax.Text = "Receiver Ajax"
                item_receivers.DropDownItems.Add(menu_receiber_ajax)
            End If
            If menu_receiber_ajax_status Is Nothing Then
                menu_receiber_ajax_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ajax_status.Text = "State"
                Else
                    menu_receiber_ajax_status.Text = "Estado"
                End If
                menu_receiber_ajax.DropDownItems.Add(menu_receiber_ajax_status)
            End If
            If menu_receiber_ajax_start Is Nothing Then
                menu_receiber_ajax_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ajax_start.Text = "Start"
                Else
                    menu_receiber_ajax_start.Text = "Iniciar"
                End If
                menu_receiber_ajax.DropDownItems.Add(menu_receiber_ajax_start)
                AddHandler menu_receiber_ajax_start.Click, AddressOf start_receiber_ajax_click
            End If
            If menu_receiber_ajax_mensaje Is Nothing Then
                menu_receiber_ajax_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ajax_mensaje.Text = "Message"
                Else
                    menu_receiber_ajax_mensaje.Text = "Mensaje"
                End If
                menu_receiber_ajax.DropDownItems.Add(menu_receiber_ajax_mensaje)
                AddHandler menu_receiber_ajax_mensaje.Click, AddressOf mensaje_receiber_ajax_click
            End If
            If menu_receiber_ajax_revisar Is Nothing Then
                menu_receiber_ajax_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ajax_revisar.Text = "Review"
                Else
                    menu_receiber_ajax_revisar.Text = "Revisar"
                End If
                menu_receiber_ajax.DropDownItems.Add(menu_receiber_ajax_revisar)
                AddHandler menu_receiber_ajax_revisar.Click, AddressOf revisar_receiber_ajax_click
            End If
            ' Attached on every call, as for the other network receivers.
            AddHandler menu_receiber_ajax.DropDownOpened, AddressOf menu_receiber_ajax_opnened
            ' These are the last DropDownClosed handlers on a direct child of the top item. The
            ' three receivers that follow get none.
            AddHandler menu_receiber_ajax.DropDownClosed, AddressOf menu_receiber_ajax_closed

            'receiber Ademco IP
            If menu_receiber_ademco_ip Is Nothing Then
                ' Ademco IP, Ademco Listen and Power Manage differ from the blocks above. They get
                ' a DropDownOpened handler but no DropDownClosed handler.
                menu_receiber_ademco_ip = New ToolStripMenuItem()
                ' The label ends in "1", yet this method builds only one Ademco IP submenu, and
                ' the field name has no number. On a first build it sits at index 10 of the top
                ' item.
                menu_receiber_ademco_ip.Text = "Receiver Ademco IP 1"
                item_receivers.DropDownItems.Add(menu_receiber_ademco_ip)
            End If
            If menu_receiber_ademco_ip_status Is Nothing Then
                menu_receiber_ademco_ip_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ademco_ip_status.Text = "State"
                Else
                    menu_receiber_ademco_ip_status.Text = "Estado"
                End If
                menu_receiber_ademco_ip.DropDownItems.Add(menu_receiber_ademco_ip_status)
            End If
            If menu_receiber_ademco_ip_start Is Nothing Then
                menu_receiber_ademco_ip_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ademco_ip_start.Text = "Start"
                Else
                    menu_receiber_ademco_ip_start.Text = "Iniciar"
                End If
                menu_receiber_ademco_ip.DropDownItems.Add(menu_receiber_ademco_ip_start)
                ' Ademco IP's Start, Message and Review handlers follow the same per-receiver
                ' naming as the network receivers above.
                AddHandler menu_receiber_ademco_ip_start.Click, AddressOf start_receiber_ademco_ip_click
            End If
            If menu_receiber_ademco_ip_mensaje Is Nothing Then
                menu_receiber_ademco_ip_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ademco_ip_mensaje.Text = "Message"
                Else
                    menu_receiber_ademco_ip_mensaje.Text = "Mensaje"
                End If
                menu_receiber_ademco_ip.DropDownItems.Add(menu_receiber_ademco_ip_mensaje)
                AddHandler menu_receiber_ademco_ip_mensaje.Click, AddressOf mensaje_receiber_ademco_ip_click
            End If
            If menu_receiber_ademco_ip_revisar Is Nothing Then
                menu_receiber_ademco_ip_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ademco_ip_revisar.Text = "Review"
                Else
                    menu_receiber_ademco_ip_revisar.Text = "Revisar"
                End If
                menu_receiber_ademco_ip.DropDownItems.Add(menu_receiber_ademco_ip_revisar)
                AddHandler menu_receiber_ademco_ip_revisar.Click, AddressOf revisar_receiber_ademco_ip_click
            End If
            ' Only DropDownOpened is attached here. This line runs on every call as well.
            AddHandler menu_receiber_ademco_ip.DropDownOpened, AddressOf menu_receiber_ademco_ip_opnened

            'Receiver Ademco Listen
            If menu_receiber_ademco_listen Is Nothing Then
                ' Same item layout as Ademco IP, and likewise no DropDownClosed handler.
                menu_receiber_ademco_listen = New ToolStripMenuItem()
                ' Ademco Listen sits at index 11 on a first build, between Ademco IP and Power
                ' Manage.
                menu_receiber_ademco_listen.Text = "Receiver Ademco Listen"
                item_receivers.DropDownItems.Add(menu_receiber_ademco_listen)
            End If
            If menu_receiber_ademco_listen_status Is Nothing Then
                menu_receiber_ademco_listen_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ademco_listen_status.Text = "State"
                Else
                    menu_receiber_ademco_listen_status.Text = "Estado"
                End If
                menu_receiber_ademco_listen.DropDownItems.Add(menu_receiber_ademco_listen_status)
            End If
            If menu_receiber_ademco_listen_start Is Nothing Then
                menu_receiber_ademco_listen_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ademco_listen_start.Text = "Start"
                Else
                    menu_receiber_ademco_listen_start.Text = "Iniciar"
                End If
                menu_receiber_ademco_listen.DropDownItems.Add(menu_receiber_ademco_listen_start)
                AddHandler menu_receiber_ademco_listen_start.Click, AddressOf start_receiber_ademco_listen_click
            End If
            If menu_receiber_ademco_listen_mensaje Is Nothing Then
                menu_receiber_ademco_listen_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ademco_listen_mensaje.Text = "Message"
                Else
                    menu_receiber_ademco_listen_mensaje.Text = "Mensaje"
                End If
                menu_receiber_ademco_listen.DropDownItems.Add(menu_receiber_ademco_listen_mensaje)
                AddHandler menu_receiber_ademco_listen_mensaje.Click, AddressOf mensaje_receiber_ademco_listen_click
            End If
            If menu_receiber_ademco_listen_revisar Is Nothing Then
                menu_receiber_ademco_listen_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_ademco_listen_revisar.Text = "Review"
                Else
                    menu_receiber_ademco_listen_revisar.Text = "Revisar"
                End If
                menu_receiber_ademco_listen.DropDownItems.Add(menu_receiber_ademco_listen_revisar)
                AddHandler menu_receiber_ademco_listen_revisar.Click, AddressOf revisar_receiber_ademco_listen_click
            End If
            ' Opened only, added again on each call.
            AddHandler menu_receiber_ademco_listen.DropDownOpened, AddressOf menu_receiber_ademco_listen_opnened

            'receiber Power Manage
            If menu_receiber_pm Is Nothing Then
                ' Power Manage keeps the four-item layout. Its Review handler name does not follow
                ' the revisar_receiber_<name>_click form of the others, so a search on that form
                ' misses it.
                menu_receiber_pm = New ToolStripMenuItem()
                ' Power Manage is index 12 on a first build, the last receiver placed directly in
                ' the top item.
                menu_receiber_pm.Text = "Receiver Power Manage"
                item_receivers.DropDownItems.Add(menu_receiber_pm)
            End If
            If menu_receiber_pm_status Is Nothing Then
                menu_receiber_pm_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_pm_status.Text = "State"
                Else
                    menu_receiber_pm_status.Text = "Estado"
                End If
                menu_receiber_pm.DropDownItems.Add(menu_receiber_pm_status)
            End If
            If menu_receiber_pm_start Is Nothing Then
                menu_receiber_pm_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_pm_start.Text = "Start"
                Else
                    menu_receiber_pm_start.Text = "Iniciar"
                End If
                menu_receiber_pm.DropDownItems.Add(menu_receiber_pm_start)
                ' start_receiber_pm_click follows the usual naming, unlike the Review handler
                ' further down in this block.
                AddHandler menu_receiber_pm_start.Click, AddressOf start_receiber_pm_click
            End If
            If menu_receiber_pm_mensaje Is Nothing Then
                menu_receiber_pm_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_pm_mensaje.Text = "Message"
                Else
                    menu_receiber_pm_mensaje.Text = "Mensaje"
                End If
                menu_receiber_pm.DropDownItems.Add(menu_receiber_pm_mensaje)
                AddHandler menu_receiber_pm_mensaje.Click, AddressOf mensaje_receiber_pm_click
            End If
            If menu_receiber_pm_revisar Is Nothing Then
                menu_receiber_pm_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_pm_revisar.Text = "Review"
                Else
                    menu_receiber_pm_revisar.Text = "Revisar"
                End If
                ' Review is still appended fourth here; only its handler name differs from the
                ' pattern.
                menu_receiber_pm.DropDownItems.Add(menu_receiber_pm_revisar)
                ' Renaming either this handler or its method means changing both together.
                AddHandler menu_receiber_pm_revisar.Click, AddressOf revisar_receiber_pm_ip_click
            End If
            ' Opened only, added again on each call.
            AddHandler menu_receiber_pm.DropDownOpened, AddressOf menu_receiber_pm_opnened

            'receiber Serial

            If menu_receiber_serial Is Nothing Then
                ' Serial receivers sit one level deeper. This parent holds Serial 1 to 8 as
                ' submenus and gets no State, Start or handlers of its own.
                menu_receiber_serial = New ToolStripMenuItem()
                ' The Serial parent is the fourteenth and last child of the top item, at index 13
                ' on a first build. Opening it runs nothing from this method, because no
                ' DropDownOpened handler is attached to it.
                menu_receiber_serial.Text = "Receiver Serial"
                item_receivers.DropDownItems.Add(menu_receiber_serial)
            End If
            If menu_receiber_serial1 Is Nothing Then
                ' Added to menu_receiber_serial, not item_receivers. If the serial parent already
                ' existed, Serial 1 joins it there.
                menu_receiber_serial1 = New ToolStripMenuItem()
                ' Serial 1 is index 0 of the serial parent. Its own submenu holds State, Start,
                ' Message and Review at indexes 0 to 3, as for the other receivers.
                menu_receiber_serial1.Text = "Receiver Serial 1"
                ' This line and every Serial n block need menu_receiber_serial, which the block
                ' above sets. If the serial parent block came after them, the first call would
                ' stop here with a null reference and show the message.
                menu_receiber_serial.DropDownItems.Add(menu_receiber_serial1)
            End If
            If menu_receiber_serial1_status Is Nothing Then
                ' Serial State items read "State" or "Estado" like all the others. The serial
                ' number appears only in the submenu name.
                menu_receiber_serial1_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial1_status.Text = "State"
                Else
                    menu_receiber_serial1_status.Text = "Estado"
                End If
                menu_receiber_serial1.DropDownItems.Add(menu_receiber_serial1_status)
            End If
            If menu_receiber_serial1_start Is Nothing Then
                menu_receiber_serial1_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial1_start.Text = "Start"
                Else
                    menu_receiber_serial1_start.Text = "Iniciar"
                End If
                menu_receiber_serial1.DropDownItems.Add(menu_receiber_serial1_start)
                ' Each Serial n block binds its own numbered methods. Serial 3's Start runs
                ' start_receiber_serial3_click, not the Serial 1 method.
                AddHandler menu_receiber_serial1_start.Click, AddressOf start_receiber_serial1_click
            End If
            If menu_receiber_serial1_mensaje Is Nothing Then
                menu_receiber_serial1_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial1_mensaje.Text = "Message"
                Else
                    menu_receiber_serial1_mensaje.Text = "Mensaje"
                End If
                menu_receiber_serial1.DropDownItems.Add(menu_receiber_serial1_mensaje)
                AddHandler menu_receiber_serial1_mensaje.Click, AddressOf mensaje_receiber_serial1_click
            End If
            If menu_receiber_serial1_revisar Is Nothing Then
                menu_receiber_serial1_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial1_revisar.Text = "Review"
                Else
                    menu_receiber_serial1_revisar.Text = "Revisar"
                End If
                menu_receiber_serial1.DropDownItems.Add(menu_receiber_serial1_revisar)
                AddHandler menu_receiber_serial1_revisar.Click, AddressOf revisar_receiber_serial1_click
            End If
            ' Both Opened and Closed are attached here, and they are added again on every call,
            ' like the IP handlers.
            AddHandler menu_receiber_serial1.DropDownOpened, AddressOf menu_receiber_serial1_opnened
            ' Worked count for a nested submenu: after two calls, opening Receiver Serial and then
            ' Serial 1 runs menu_receiber_serial1_opnened twice. Nothing runs for the parent,
            ' which has no handler.
            AddHandler menu_receiber_serial1.DropDownClosed, AddressOf menu_receiber_serial1_closed

            '****************************************************
            'receiber serial 2

            If menu_receiber_serial2 Is Nothing Then
                ' Serial 2 to Serial 8 repeat the Serial 1 layout under the same serial parent, in
                ' numeric order.
                menu_receiber_serial2 = New ToolStripMenuItem()
                ' Serial 2 is index 1 of the serial parent. In general, Serial n sits at index n -
                ' 1 on a first build.
                menu_receiber_serial2.Text = "Receiver Serial 2"
                menu_receiber_serial.DropDownItems.Add(menu_receiber_serial2)
            End If
            If menu_receiber_serial2_status Is Nothing Then
                menu_receiber_serial2_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial2_status.Text = "State"
                Else
                    menu_receiber_serial2_status.Text = "Estado"
                End If
                menu_receiber_serial2.DropDownItems.Add(menu_receiber_serial2_status)
            End If
            If menu_receiber_serial2_start Is Nothing Then
                menu_receiber_serial2_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial2_start.Text = "Start"
                Else
                    menu_receiber_serial2_start.Text = "Iniciar"
                End If
                menu_receiber_serial2.DropDownItems.Add(menu_receiber_serial2_start)
                AddHandler menu_receiber_serial2_start.Click, AddressOf start_receiber_serial2_click
            End If
            If menu_receiber_serial2_mensaje Is Nothing Then
                menu_receiber_serial2_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial2_mensaje.Text = "Message"
                Else
                    menu_receiber_serial2_mensaje.Text = "Mensaje"
                End If
                menu_receiber_serial2.DropDownItems.Add(menu_receiber_serial2_mensaje)
                AddHandler menu_receiber_serial2_mensaje.Click, AddressOf mensaje_receiber_serial2_click
            End If
            If menu_receiber_serial2_revisar Is Nothing Then
                menu_receiber_serial2_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial2_revisar.Text = "Review"
                Else
                    menu_receiber_serial2_revisar.Text = "Revisar"
                End If
                menu_receiber_serial2.DropDownItems.Add(menu_receiber_serial2_revisar)
                AddHandler menu_receiber_serial2_revisar.Click, AddressOf revisar_receiber_serial2_click
            End If
            ' These run on every call, as for Serial 1.
            AddHandler menu_receiber_serial2.DropDownOpened, AddressOf menu_receiber_serial2_opnened
            ' Every Serial n gets the same pair of handlers, one more copy of each on every call.
            AddHandler menu_receiber_serial2.DropDownClosed, AddressOf menu_receiber_serial2_closed

            '****************************************************
            'receiber serial 3

            If menu_receiber_serial3 Is Nothing Then
                menu_receiber_serial3 = New ToolStripMenuItem()
                ' Serial 3 goes in at index 2 of the serial parent.
                menu_receiber_serial3.Text = "Receiver Serial 3"
                menu_receiber_serial.DropDownItems.Add(menu_receiber_serial3)
            End If
            If menu_receiber_serial3_status Is Nothing Then
                menu_receiber_serial3_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial3_status.Text = "State"
                Else
                    menu_receiber_serial3_status.Text = "Estado"
                End If
                menu_receiber_serial3.DropDownItems.Add(menu_receiber_serial3_status)
            End If
            If menu_receiber_serial3_start Is Nothing Then
                menu_receiber_serial3_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial3_start.Text = "Start"
                Else
                    menu_receiber_serial3_start.Text = "Iniciar"
                End If
                menu_receiber_serial3.DropDownItems.Add(menu_receiber_serial3_start)
                AddHandler menu_receiber_serial3_start.Click, AddressOf start_receiber_serial3_click
            End If
            If menu_receiber_serial3_mensaje Is Nothing Then
                menu_receiber_serial3_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial3_mensaje.Text = "Message"
                Else
                    menu_receiber_serial3_mensaje.Text = "Mensaje"
                End If

                ' Message is appended third under Serial 3, after State and Start.
                menu_receiber_serial3.DropDownItems.Add(menu_receiber_serial3_mensaje)
                AddHandler menu_receiber_serial3_mensaje.Click, AddressOf mensaje_receiber_serial3_click
            End If
            If menu_receiber_serial3_revisar Is Nothing Then
                menu_receiber_serial3_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial3_revisar.Text = "Review"
                Else
                    menu_receiber_serial3_revisar.Text = "Revisar"
                End If

                menu_receiber_serial3.DropDownItems.Add(menu_receiber_serial3_revisar)
                AddHandler menu_receiber_serial3_revisar.Click, AddressOf revisar_receiber_serial3_click
            End If
            ' These run on every call, as for Serial 1.
            AddHandler menu_receiber_serial3.DropDownOpened, AddressOf menu_receiber_serial3_opnened
            AddHandler menu_receiber_serial3.DropDownClosed, AddressOf menu_receiber_serial3_closed

            '****************************************************
            'receiber serial 4

            If menu_receiber_serial4 Is Nothing Then
                menu_receiber_serial4 = New ToolStripMenuItem()
                ' Serial 4 goes in at index 3 of the serial parent.
                menu_receiber_serial4.Text = "Receiver Serial 4"
                menu_receiber_serial.DropDownItems.Add(menu_receiber_serial4)
            End If
            If menu_receiber_serial4_status Is Nothing Then
                menu_receiber_serial4_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial4_status.Text = "State"
                Else
                    menu_receiber_serial4_status.Text = "Estado"
                End If

                menu_receiber_serial4.DropDownItems.Add(menu_receiber_serial4_status)
            End If
            If menu_receiber_serial4_start Is Nothing Then
                menu_receiber_serial4_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial4_start.Text = "Start"
                Else
                    menu_receiber_serial4_start.Text = "Iniciar"
                End If
                menu_receiber_serial4.DropDownItems.Add(menu_receiber_serial4_start)
                AddHandler menu_receiber_serial4_start.Click, AddressOf start_receiber_serial4_click
            End If
            If menu_receiber_serial4_mensaje Is Nothing Then
                menu_receiber_serial4_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial4_mensaje.Text = "Message"
                Else
                    menu_receiber_serial4_mensaje.Text = "Mensaje"
                End If

                menu_receiber_serial4.DropDownItems.Add(menu_receiber_serial4_mensaje)
                AddHandler menu_receiber_serial4_mensaje.Click, AddressOf mensaje_receiber_serial4_click
            End If
            If menu_receiber_serial4_revisar Is Nothing Then
                menu_receiber_serial4_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial4_revisar.Text = "Review"
                Else
                    menu_receiber_serial4_revisar.Text = "Revisar"
                End If

                menu_receiber_serial4.DropDownItems.Add(menu_receiber_serial4_revisar)
                AddHandler menu_receiber_serial4_revisar.Click, AddressOf revisar_receiber_serial4_click
            End If
            ' These run on every call, as for Serial 1.
            AddHandler menu_receiber_serial4.DropDownOpened, AddressOf menu_receiber_serial4_opnened
            AddHandler menu_receiber_serial4.DropDownClosed, AddressOf menu_receiber_serial4_closed

            '****************************************************
            'receiber serial 5

            If menu_receiber_serial5 Is Nothing Then
                menu_receiber_serial5 = New ToolStripMenuItem()
                ' Serial 5 goes in at index 4 of the serial parent.
                menu_receiber_serial5.Text = "Receiver Serial 5"
                menu_receiber_serial.DropDownItems.Add(menu_receiber_serial5)
            End If
            If menu_receiber_serial5_status Is Nothing Then
                menu_receiber_serial5_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial5_status.Text = "State"
                Else
                    menu_receiber_serial5_status.Text = "Estado"
                End If

                menu_receiber_serial5.DropDownItems.Add(menu_receiber_serial5_status)
            End If
            If menu_receiber_serial5_start Is Nothing Then
                menu_receiber_serial5_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial5_start.Text = "Start"
                Else
                    menu_receiber_serial5_start.Text = "Iniciar"
                End If

                menu_receiber_serial5.DropDownItems.Add(menu_receiber_serial5_start)
                AddHandler menu_receiber_serial5_start.Click, AddressOf start_receiber_serial5_click
            End If
            If menu_receiber_serial5_mensaje Is Nothing Then
                menu_receiber_serial5_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial5_mensaje.Text = "Message"
                Else
                    menu_receiber_serial5_mensaje.Text = "Mensaje"
                End If

                menu_receiber_serial5.DropDownItems.Add(menu_receiber_serial5_mensaje)
                AddHandler menu_receiber_serial5_mensaje.Click, AddressOf mensaje_receiber_serial5_click
            End If
            If menu_receiber_serial5_revisar Is Nothing Then
                menu_receiber_serial5_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial5_revisar.Text = "Review"
                Else
                    menu_receiber_serial5_revisar.Text = "Revisar"
                End If
                menu_receiber_serial5.DropDownItems.Add(menu_receiber_serial5_revisar)
                AddHandler menu_receiber_serial5_revisar.Click, AddressOf revisar_receiber_serial5_click
            End If
            ' These run on every call, as for Serial 1.
            AddHandler menu_receiber_serial5.DropDownOpened, AddressOf menu_receiber_serial5_opnened
            AddHandler menu_receiber_serial5.DropDownClosed, AddressOf menu_receiber_serial5_closed
            '****************************************************
            'receiber serial 6

            If menu_receiber_serial6 Is Nothing Then
                menu_receiber_serial6 = New ToolStripMenuItem()
                ' Serial 6 goes in at index 5 of the serial parent.
                menu_receiber_serial6.Text = "Receiver Serial 6"
                menu_receiber_serial.DropDownItems.Add(menu_receiber_serial6)
            End If
            If menu_receiber_serial6_status Is Nothing Then
                menu_receiber_serial6_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial6_status.Text = "State"
                Else
                    menu_receiber_serial6_status.Text = "Estado"
                End If
                menu_receiber_serial6.DropDownItems.Add(menu_receiber_serial6_status)
            End If
            If menu_receiber_serial6_start Is Nothing Then
                menu_receiber_serial6_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial6_start.Text = "Start"
                Else
                    menu_receiber_serial6_start.Text = "Iniciar"
                End If
                menu_receiber_serial6.DropDownItems.Add(menu_receiber_serial6_start)
                AddHandler menu_receiber_serial6_start.Click, AddressOf start_receiber_serial6_click
            End If
            If menu_receiber_serial6_mensaje Is Nothing Then
                menu_receiber_serial6_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial6_mensaje.Text = "Message"
                Else
                    menu_receiber_serial6_mensaje.Text = "Mensaje"
                End If
                menu_receiber_serial6.DropDownItems.Add(menu_receiber_serial6_mensaje)
                AddHandler menu_receiber_serial6_mensaje.Click, AddressOf mensaje_receiber_serial6_click
            End If
            If menu_receiber_serial6_revisar Is Nothing Then
                menu_receiber_serial6_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial6_revisar.Text = "Review"
                Else
                    menu_receiber_serial6_revisar.Text = "Revisar"
                End If
                menu_receiber_serial6.DropDownItems.Add(menu_receiber_serial6_revisar)
                AddHandler menu_receiber_serial6_revisar.Click, AddressOf revisar_receiber_serial6_click
            End If
            ' These run on every call, as for Serial 1.
            AddHandler menu_receiber_serial6.DropDownOpened, AddressOf menu_receiber_serial6_opnened
            AddHandler menu_receiber_serial6.DropDownClosed, AddressOf menu_receiber_serial6_closed
            '****************************************************
            'receiber serial 7

            If menu_receiber_serial7 Is Nothing Then
                menu_receiber_serial7 = New ToolStripMenuItem()
                ' Serial 7 goes in at index 6 of the serial parent.
                menu_receiber_serial7.Text = "Receiver Serial 7"
                menu_receiber_serial.DropDownItems.Add(menu_receiber_serial7)
            End If
            If menu_receiber_serial7_status Is Nothing Then
                menu_receiber_serial7_status = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial7_status.Text = "State"
                Else
                    menu_receiber_serial7_status.Text = "Estado"
                End If
                menu_receiber_serial7.DropDownItems.Add(menu_receiber_serial7_status)
            End If
            If menu_receiber_serial7_start Is Nothing Then
                menu_receiber_serial7_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial7_start.Text = "Start"
                Else
                    menu_receiber_serial7_start.Text = "Iniciar"
                End If
                menu_receiber_serial7.DropDownItems.Add(menu_receiber_serial7_start)
                AddHandler menu_receiber_serial7_start.Click, AddressOf start_receiber_serial7_click
            End If
            If menu_receiber_serial7_mensaje Is Nothing Then
                menu_receiber_serial7_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial7_mensaje.Text = "Message"
                Else
                    menu_receiber_serial7_mensaje.Text = "Mensaje"
                End If
                menu_receiber_serial7.DropDownItems.Add(menu_receiber_serial7_mensaje)
                AddHandler menu_receiber_serial7_mensaje.Click, AddressOf mensaje_receiber_serial7_click
            End If
            If menu_receiber_serial7_revisar Is Nothing Then
                menu_receiber_serial7_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial7_revisar.Text = "Review"
                Else
                    menu_receiber_serial7_revisar.Text = "Revisar"
                End If
                menu_receiber_serial7.DropDownItems.Add(menu_receiber_serial7_revisar)
                AddHandler menu_receiber_serial7_revisar.Click, AddressOf revisar_receiber_serial7_click
            End If
            ' These run on every call, as for Serial 1.
            AddHandler menu_receiber_serial7.DropDownOpened, AddressOf menu_receiber_serial7_opnened
            AddHandler menu_receiber_serial7.DropDownClosed, AddressOf menu_receiber_serial7_closed

            '****************************************************
            'receiber serial 8

            If menu_receiber_serial8 Is Nothing Then
                ' Serial 8 is the last submenu added, so it is the last entry under the serial
                ' parent.
                menu_receiber_serial8 = New ToolStripMenuItem()
                ' Serial 8 goes in at index 7, which gives the serial parent eight children on a
                ' first build.
                menu_receiber_serial8.Text = "Receiver Serial 8"
                menu_receiber_serial.DropDownItems.Add(menu_receiber_serial8)
            End If
            If menu_receiber_serial8_status Is Nothing Then
                menu_receiber_serial8_status = New ToolStripMenuItem()

                If idioma = "English" Then
                    menu_receiber_serial8_status.Text = "State"
                Else
                    menu_receiber_serial8_status.Text = "Estado"
                End If
                menu_receiber_serial8.DropDownItems.Add(menu_receiber_serial8_status)
            End If
            If menu_receiber_serial8_start Is Nothing Then
                menu_receiber_serial8_start = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial8_start.Text = "Start"
                Else
                    menu_receiber_serial8_start.Text = "Iniciar"
                End If
                menu_receiber_serial8.DropDownItems.Add(menu_receiber_serial8_start)
                AddHandler menu_receiber_serial8_start.Click, AddressOf start_receiber_serial8_click
            End If
            If menu_receiber_serial8_mensaje Is Nothing Then
                menu_receiber_serial8_mensaje = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial8_mensaje.Text = "Message"
                Else
                    menu_receiber_serial8_mensaje.Text = "Mensaje"
                End If
                menu_receiber_serial8.DropDownItems.Add(menu_receiber_serial8_mensaje)
                AddHandler menu_receiber_serial8_mensaje.Click, AddressOf mensaje_receiber_serial8_click
            End If
            If menu_receiber_serial8_revisar Is Nothing Then
                menu_receiber_serial8_revisar = New ToolStripMenuItem()
                If idioma = "English" Then
                    menu_receiber_serial8_revisar.Text = "Review"
                Else
                    menu_receiber_serial8_revisar.Text = "Revisar"
                End If
                menu_receiber_serial8.DropDownItems.Add(menu_receiber_serial8_revisar)
                ' Tally for a first full build: 95 items. That is the top entry, its 3 plain
                ' items, 10 receiver submenus with 4 items each (40), the serial parent, and 8
                ' serial submenus with 4 items each (32).
                AddHandler menu_receiber_serial8_revisar.Click, AddressOf revisar_receiber_serial8_click
            End If
            ' These run on every call, as for Serial 1.
            AddHandler menu_receiber_serial8.DropDownOpened, AddressOf menu_receiber_serial8_opnened
            ' This is the last line of the Try, so on success control goes straight to Finally,
            ' which appends item_receivers to the context menu. On a first full build that entry
            ' holds all fourteen top-level children. If a later call finds every field set, the
            ' entry it appends has only its text.
            AddHandler menu_receiber_serial8.DropDownClosed, AddressOf menu_receiber_serial8_closed

        Catch ex As Exception
            ' Items built before the error stay in their fields. A later call builds only the ones
            ' still Nothing, and adds them to whichever parents exist then.
            Err.Clear()
            ' The message box is modal. The remaining blocks are not resumed after it closes.
            MsgBox(ex.Message)
        Finally
            ' This runs both after success and after a caught error, so a partly built submenu is
            ' still shown. NotifyIcon1.ContextMenuStrip must already be set. An exception thrown
            ' here is outside the Catch and leaves the method.
            NotifyIcon1.ContextMenuStrip.Items.Add(item_receivers)
        End Try

    End Sub

End Class
