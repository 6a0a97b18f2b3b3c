Imports System.Web.Script.Serialization
Imports System.Net.Http ' HttpClient
Imports System.Net.Http.Headers
Imports System.Web
Imports System.ServiceProcess
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Partial Public Class Telegram
   Inherits System.ServiceProcess.ServiceBase

   ''' <summary>
   ''' Sends one message through the next set channel in turn. Slots 0 to 7 of variables_whats_dist
   ''' are the channels, and a slot counts as set when it is not "". The slot picked for this call
   ''' goes to its sender as the third argument: slot 0 to send_message, and slot k to send_messageK
   ''' for k from 1 to 7.
   ''' </summary>
   Private Sub distribuir_whats(ByVal variables_whats_dist)

       ' These reads sit outside the Try. An array with fewer than 12 elements throws here, and
       ' that exception reaches the caller instead of being cleared below.
       Dim mensagem As Object = variables_whats_dist(0)
       Dim tel As Object = variables_whats_dist(1)
       Dim versp As Object = variables_whats_dist(2)
       Dim versp1 As Object = variables_whats_dist(3)
       Dim versp2 As Object = variables_whats_dist(4)
       Dim versp3 As Object = variables_whats_dist(5)
       Dim versp4 As Object = variables_whats_dist(6)
       Dim versp5 As Object = variables_whats_dist(7)
       ' Slots 8 and 9 are passed as the first two arguments and slots 10 and 11 as the fourth and
       ' fifth to every sender. None of them is tested when picking a channel.
       Dim versp6 As Object = variables_whats_dist(8)
       Dim versp7 As Object = variables_whats_dist(9)
       Dim returnn As Object = variables_whats_dist(10)
       Dim sender As Object = variables_whats_dist(11)
       Try

           Dim slots() As Object = {mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5}
           Dim filled As Integer = 0
           For Each slot As Object In slots
               If slot <> "" Then filled += 1
           Next
           If count_whats >= filled Then count_whats = 0

           ' Select Case True runs only the first Case whose condition is True. The named cases
           ' cover patterns where the set slots form one unbroken run somewhere in slots 0 to 7.
           ' Any other pattern falls to Case Else, which rotates over the set slots in slot order,
           ' for example slots 0 and 2 set with slot 1 empty. All eight slots empty sends nothing.
           Select Case True

               ' With only slot 0 set there is nothing to rotate, so the counter is neither read
               ' nor changed. Slot 0 is passed twice: once as the chosen channel and once among
               ' the eight channel slots.
               Case mensagem <> "" And tel = "" And versp = "" And versp1 = "" And versp2 = "" And versp3 = "" And versp4 = "" And versp5 = ""

                   send_message(versp6, versp7, mensagem, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)

               Case mensagem <> "" And tel <> "" And versp = "" And versp1 = "" And versp2 = "" And versp3 = "" And versp4 = "" And versp5 = ""

                   ' count_whats is not local, so its value carries from one call to the next and
                   ' is shared by every branch below. In each branch the counter moves only after
                   ' the send returns.
                   If count_whats = 0 Then
                       send_message(versp6, versp7, mensagem, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       ' Resetting to 0 on the last slot keeps the counter within 0 to N - 1 for a
                       ' run of N set slots. With slots 0 and 1 set, the calls alternate slot 0,
                       ' slot 1, slot 0, slot 1.
                       send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               ' With slots 0, 1 and 2 set, successive calls use slot 0, slot 1 and slot 2. The
               ' counter then returns to 0, so the fourth call uses slot 0 again.
               Case mensagem <> "" And tel <> "" And versp <> "" And versp1 = "" And versp2 = "" And versp3 = "" And versp4 = "" And versp5 = ""

                   If count_whats = 0 Then
                       send_message(versp6, versp7, mensagem, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 1 Then
                       send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               ' With slots 0 to 3 set, the counter takes the values 0, 1, 2, 3 and then wraps to
               ' 0, giving slot order 0, 1, 2, 3.
               Case mensagem <> "" And tel <> "" And versp <> "" And versp1 <> "" And versp2 = "" And versp3 = "" And versp4 = "" And versp5 = ""

                   If count_whats = 0 Then
                       send_message(versp6, versp7, mensagem, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 1 Then
                       send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem <> "" And tel <> "" And versp <> "" And versp1 <> "" And versp2 <> "" And versp3 = "" And versp4 = "" And versp5 = ""

                   If count_whats = 0 Then
                       send_message(versp6, versp7, mensagem, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 1 Then
                       send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 4 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem <> "" And tel <> "" And versp <> "" And versp1 <> "" And versp2 <> "" And versp3 <> "" And versp4 = "" And versp5 = ""

                   If count_whats = 0 Then
                       send_message(versp6, versp7, mensagem, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 1 Then
                       send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 4 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 5 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem <> "" And tel <> "" And versp <> "" And versp1 <> "" And versp2 <> "" And versp3 <> "" And versp4 <> "" And versp5 = ""

                   If count_whats = 0 Then
                       send_message(versp6, versp7, mensagem, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 1 Then
                       send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 4 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 5 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 6 Then
                       send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               ' With all eight slots set, the counter runs from 0 to 7 and each slot is used once
               ' in every eight calls.
               Case mensagem <> "" And tel <> "" And versp <> "" And versp1 <> "" And versp2 <> "" And versp3 <> "" And versp4 <> "" And versp5 <> ""

                   If count_whats = 0 Then
                       send_message(versp6, versp7, mensagem, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 1 Then
                       send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 4 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 5 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 6 Then
                       send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 7 Then
                       send_message7(versp6, versp7, versp5, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               ' From here on slot 0 is empty. The rotation covers only the set run, and each slot
               ' is still used once per full cycle. Single-slot branches below leave the counter
               ' as it is.
               Case mensagem = "" And tel <> "" And versp = "" And versp1 = "" And versp2 = "" And versp3 = "" And versp4 = "" And versp5 = ""

                   send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)

               Case mensagem = "" And tel <> "" And versp <> "" And versp1 = "" And versp2 = "" And versp3 = "" And versp4 = "" And versp5 = ""

                   If count_whats = 0 Then
                       send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 1 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel <> "" And versp <> "" And versp1 <> "" And versp2 = "" And versp3 = "" And versp4 = "" And versp5 = ""

                   If count_whats = 0 Then
                       send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 1 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               ' With slots 1 to 4 set, counter 0 maps to slot 1 and counter 3 to slot 4. A fifth
               ' call starts again at slot 1.
               Case mensagem = "" And tel <> "" And versp <> "" And versp1 <> "" And versp2 <> "" And versp3 = "" And versp4 = "" And versp5 = ""

                   If count_whats = 0 Then
                       send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 1 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel <> "" And versp <> "" And versp1 <> "" And versp2 <> "" And versp3 <> "" And versp4 = "" And versp5 = ""

                   If count_whats = 0 Then
                       send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 1 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 4 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel <> "" And versp <> "" And versp1 <> "" And versp2 <> "" And versp3 <> "" And versp4 <> "" And versp5 = ""

                   ' Counter 0 goes to slot 6, the last set slot, and counters 1 to 5 go to slots
                   ' 1 to 5. One full cycle is 6, 1, 2, 3, 4, 5.
                   If count_whats = 0 Then
                       send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 1 Then
                       send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 4 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 5 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel <> "" And versp <> "" And versp1 <> "" And versp2 <> "" And versp3 <> "" And versp4 <> "" And versp5 <> ""

                   ' One full cycle here is slot 7, then slots 1 to 6, with the counter reset
                   ' after slot 6.
                   If count_whats = 0 Then
                       send_message7(versp6, versp7, versp5, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 1 Then
                       send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 4 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 5 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 6 Then
                       send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp <> "" And versp1 = "" And versp2 = "" And versp3 = "" And versp4 = "" And versp5 = ""

                   send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)

               Case mensagem = "" And tel = "" And versp <> "" And versp1 <> "" And versp2 = "" And versp3 = "" And versp4 = "" And versp5 = ""

                   ' The cycle here is slot 3, then slot 2.
                   If count_whats = 0 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp <> "" And versp1 <> "" And versp2 <> "" And versp3 = "" And versp4 = "" And versp5 = ""

                   ' The cycle here is slot 4, then slots 2 and 3.
                   If count_whats = 0 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp <> "" And versp1 <> "" And versp2 <> "" And versp3 <> "" And versp4 = "" And versp5 = ""

                   ' The cycle here is slot 5, then slots 2, 3 and 4.
                   If count_whats = 0 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp <> "" And versp1 <> "" And versp2 <> "" And versp3 <> "" And versp4 <> "" And versp5 = ""

                   ' The cycle here is slot 6, then slots 2 to 5.
                   If count_whats = 0 Then
                       send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 4 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp <> "" And versp1 <> "" And versp2 <> "" And versp3 <> "" And versp4 <> "" And versp5 <> ""

                   ' The cycle here is slots 6 and 7, then slots 2 to 5. Counter values 0 to 5
                   ' cover all six set slots.
                   If count_whats = 0 Then
                       send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message7(versp6, versp7, versp5, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 4 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 5 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp = "" And versp1 <> "" And versp2 = "" And versp3 = "" And versp4 = "" And versp5 = ""

                   send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)

               Case mensagem = "" And tel = "" And versp = "" And versp1 <> "" And versp2 <> "" And versp3 = "" And versp4 = "" And versp5 = ""

                   If count_whats = 0 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp = "" And versp1 <> "" And versp2 <> "" And versp3 <> "" And versp4 = "" And versp5 = ""

                   ' The cycle here is slots 4 and 5, then slot 3.
                   If count_whats = 0 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp = "" And versp1 <> "" And versp2 <> "" And versp3 <> "" And versp4 <> "" And versp5 = ""

                   ' The cycle here is slots 5 and 6, then slots 3 and 4.
                   If count_whats = 0 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp = "" And versp1 <> "" And versp2 <> "" And versp3 <> "" And versp4 <> "" And versp5 <> ""

                   ' The cycle here is slots 6 and 7, then slots 3, 4 and 5.
                   If count_whats = 0 Then
                       send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message7(versp6, versp7, versp5, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 4 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp = "" And versp1 = "" And versp2 <> "" And versp3 = "" And versp4 = "" And versp5 = ""

                   send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)

               Case mensagem = "" And tel = "" And versp = "" And versp1 = "" And versp2 <> "" And versp3 <> "" And versp4 = "" And versp5 = ""

                   ' The cycle here is slot 5, then slot 4.
                   If count_whats = 0 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp = "" And versp1 = "" And versp2 <> "" And versp3 <> "" And versp4 <> "" And versp5 = ""

                   If count_whats = 0 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp = "" And versp1 = "" And versp2 <> "" And versp3 <> "" And versp4 <> "" And versp5 <> ""

                   ' The cycle here is slots 5, 6 and 7, then slot 4.
                   If count_whats = 0 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message7(versp6, versp7, versp5, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 3 Then
                       send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp = "" And versp1 = "" And versp2 = "" And versp3 <> "" And versp4 = "" And versp5 = ""

                   send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)

               Case mensagem = "" And tel = "" And versp = "" And versp1 = "" And versp2 = "" And versp3 <> "" And versp4 <> "" And versp5 = ""

                   If count_whats = 0 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp = "" And versp1 = "" And versp2 = "" And versp3 <> "" And versp4 <> "" And versp5 <> ""

                   ' The cycle here is slot 7, then slots 5 and 6.
                   If count_whats = 0 Then
                       send_message7(versp6, versp7, versp5, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1

                   ElseIf count_whats = 2 Then
                       send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp = "" And versp1 = "" And versp2 = "" And versp3 = "" And versp4 <> "" And versp5 = ""

                   send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)

               Case mensagem = "" And tel = "" And versp = "" And versp1 = "" And versp2 = "" And versp3 = "" And versp4 <> "" And versp5 <> ""

                   ' The cycle here is slot 7, then slot 6.
                   If count_whats = 0 Then
                       send_message7(versp6, versp7, versp5, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats += 1
                   ElseIf count_whats = 1 Then
                       send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       count_whats = 0
                   End If

               Case mensagem = "" And tel = "" And versp = "" And versp1 = "" And versp2 = "" And versp3 = "" And versp4 = "" And versp5 <> ""

                   send_message7(versp6, versp7, versp5, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)

               Case Else

                   If filled > 0 Then
                       Dim picked As Integer = -1
                       Dim seen As Integer = -1
                       For i As Integer = 0 To 7
                           If slots(i) <> "" Then
                               seen += 1
                               If seen = count_whats Then
                                   picked = i
                                   Exit For
                               End If
                           End If
                       Next

                       Select Case picked
                           Case 0
                               send_message(versp6, versp7, mensagem, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                           Case 1
                               send_message1(versp6, versp7, tel, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                           Case 2
                               send_message2(versp6, versp7, versp, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                           Case 3
                               send_message3(versp6, versp7, versp1, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                           Case 4
                               send_message4(versp6, versp7, versp2, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                           Case 5
                               send_message5(versp6, versp7, versp3, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                           Case 6
                               send_message6(versp6, versp7, versp4, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                           Case 7
                               send_message7(versp6, versp7, versp5, returnn, sender, mensagem, tel, versp, versp1, versp2, versp3, versp4, versp5)
                       End Select

                       If count_whats + 1 >= filled Then
                           count_whats = 0
                       Else
                           count_whats += 1
                       End If
                   End If

           End Select

       Catch ex As Exception

           ' The exception is cleared and not rethrown, so a failed send ends the call quietly.
           ' Because each send comes before its counter update, a throwing send also leaves
           ' count_whats unchanged, and the next call picks the same channel again.
           Err.Clear()

       End Try

   End Sub
End Class
