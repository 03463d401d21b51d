' One test a job of the dialog, through its own handlers.
Public Class JobTests

    ''' <summary>
    ''' The five product status boxes; with a saved lock that the license lookup refuses, the
    ''' start-up test expects every one of them to show the not-purchased text.
    ''' </summary>
    Private Shared ReadOnly ProductBoxes As String() = {"dt_editbox", "st_editbox", "l3d_editbox", "de_editbox", "rc_editbox"}
    ''' <summary>
    ''' The whole caption-and-text line that Boxes records for the message asking for a lock number;
    ''' tests compare complete lists against it, so any extra box fails them.
    ''' </summary>
    Private Const E3200 As String = "AlriFen Error: Error E3200 Please paste in your Cloud Lock Number"

    <Fact>
    Public Sub Start_without_a_saved_lock_asks_for_one()
        ' With nothing saved, the dialog has neither email nor lock, so Show should raise exactly
        ' this one box and leave both boxes at the "?" placeholder.
        ClearRegistry()
        Using dialog As New m_serial()
            Assert.Equal({E3200}, Boxes(AddressOf dialog.Show))
            Assert.Equal("?", dialog.m_get_tile("login_email"))
            Assert.Equal("?", dialog.m_get_tile("lock_number"))
        End Using
    End Sub

    <Fact>
    Public Sub Start_with_a_saved_lock_shows_the_refused_key()
        ' A saved email and a well-formed lock carry start-up past the format checks to the
        ' license lookup, which refuses the key here; the first box names the lock with a CLOUD-
        ' prefix, and the saved values fill the boxes.
        ClearRegistry("LoginEmail", "user@example.com", "CloudLockNumber", VALID_LOCK)
        Using dialog As New m_serial()
            Dim shown = Boxes(AddressOf dialog.Show)
            Assert.StartsWith("AlriFen Error: Error E3202 Cannot find Cloud License CLOUD-" & VALID_LOCK, shown(0))
            Assert.Equal("user@example.com", dialog.m_get_tile("login_email"))
            Assert.Equal(VALID_LOCK, dialog.m_get_tile("lock_number"))
            For Each box In ProductBoxes
                Assert.Equal("Not purchased Or No Internet", dialog.m_get_tile(box))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Start_with_a_saved_lock_in_a_bad_format_says_so()
        ' A lock too short for the cloud pattern must stop start-up at the format check;
        ' Assert.Single proves no lookup message follows it.
        ClearRegistry("CloudLockNumber", "ABCD-EFGH")
        Using dialog As New m_serial()
            Dim shown = Boxes(AddressOf dialog.Show)
            Assert.Single(shown)
            Assert.StartsWith("AlriFen Error: Error E3201 Invalid Cloud Lock Number format", shown(0))
        End Using
    End Sub

    <Fact>
    Public Sub Leaving_the_email_box_cleans_the_address_or_refuses_it()
        Using dialog As New m_serial()
            ' The leading space and the parentheses are expected to be stripped on LostFocus
            ' without any box, and the cleaned address copied into G_LOGIN_EMAIL_NEW.
            dialog.m_set_tile("login_email", " user(1)@example.com")
            Assert.Empty(Boxes(Sub() Leave(dialog, "login_email")))
            Assert.Equal("user1@example.com", dialog.m_get_tile("login_email"))
            Assert.Equal("user1@example.com", dialog.G_LOGIN_EMAIL_NEW)

            ' An address without an at sign is refused with E3205, and G_LOGIN_EMAIL_NEW keeps the
            ' last accepted address.
            dialog.m_set_tile("login_email", "user.example.com")
            Assert.Equal({"AlriFen Error: Error E3205 Require a valid User Login Email address"}, Boxes(Sub() Leave(dialog, "login_email")))
            Assert.Equal("user1@example.com", dialog.G_LOGIN_EMAIL_NEW)
        End Using
    End Sub

    <Fact>
    Public Sub Leaving_the_lock_number_box_cleans_the_number_or_puts_the_last_one_back()
        Using dialog As New m_serial()
            ' Lower case, a leading space and a trailing tab are expected to come out as the
            ' upper-case valid lock, stored in both the box and G_LOCK_NUMBER_NEW.
            dialog.m_set_tile("lock_number", " abcd-efgh-ij1k-lmno-pqrs" & vbTab)
            Assert.Empty(Boxes(Sub() Leave(dialog, "lock_number")))
            Assert.Equal(VALID_LOCK, dialog.m_get_tile("lock_number"))
            Assert.Equal(VALID_LOCK, dialog.G_LOCK_NUMBER_NEW)

            ' This number differs from the valid one in a single character yet fails the format
            ' check; the box then gets the last accepted lock back.
            dialog.m_set_tile("lock_number", "ABCD-EFGH-IJ2K-LMNO-PQRS")
            Assert.Equal({"AlriFen Error: Error E3201 Invalid Cloud Lock Number format"}, Boxes(Sub() Leave(dialog, "lock_number")))
            Assert.Equal(VALID_LOCK, dialog.m_get_tile("lock_number"))
        End Using
    End Sub

    <Fact>
    Public Sub Lock_number_cannot_change_while_a_product_is_activated()
        ClearRegistry("LoginEmail", "user@example.com", "CloudLockNumber", VALID_LOCK)
        Using dialog As New m_serial()
            ' Show runs first so that the refused-key message from the saved lock is closed before
            ' the lock box is edited.
            Boxes(AddressOf dialog.Show)
            ' Marking one product box as activated is enough for the dialog to refuse a new lock
            ' with E3207 and keep both the box and G_LOCK_NUMBER_NEW at the saved lock.
            dialog.m_set_tile("st_editbox", "Activated on this computer")
            dialog.m_set_tile("lock_number", "WXYZ-EFGH-IJ1K-LMNO-PQRS")
            Dim shown = Boxes(Sub() Leave(dialog, "lock_number"))
            Assert.Equal({"AlriFen Error: Error E3207 You must first 'Return' the Current Lock " & VALID_LOCK}, shown)
            Assert.Equal(VALID_LOCK, dialog.m_get_tile("lock_number"))
            Assert.Equal(VALID_LOCK, dialog.G_LOCK_NUMBER_NEW)
        End Using
    End Sub

    ' Activate (and OK) and Return check the email, then the lock number, before any lock work.
    ' A refused key ends the program, so the tests stop at these checks.
    <Theory>
    <InlineData("activate_license", "activate_license_button")>
    <InlineData("activate_license", "ok_button")>
    <InlineData("return_license", "return_license_button")>
    Public Sub Activate_and_return_stop_without_an_email_or_a_lock_number(action As String, button As String)
        ClearRegistry()
        Using dialog As New m_serial()
            Boxes(AddressOf dialog.Show)
            ' First pass: with a bad email the status call returns an empty string, and every box
            ' it raises must mention E3205; Assert.All fails on any other message.
            dialog.m_set_tile("login_email", "user.example.com")
            Dim status As String = Nothing
            Dim shown = Boxes(Sub() status = dialog.m_cp_cloud_key_status(action))
            Assert.Equal("", status)
            Assert.NotEmpty(shown)
            Assert.All(shown, Sub(text) Assert.Contains("E3205", text))

            ' Second pass: a valid email with no saved lock gets past the email check through the
            ' button's own Click handler and stops at E3200.
            dialog.m_set_tile("login_email", "user@example.com")
            Assert.Equal({E3200}, Boxes(AddressOf CType(dialog.Controls(button), Button).PerformClick))
        End Using
    End Sub

    ' Mono here never opens a web address: Process.Start throws, which shows that each handler reached it.
    <Fact>
    Public Sub Request_lock_and_help_open_their_web_pages()
        ClearRegistry()
        Using dialog As New m_serial()
            Boxes(AddressOf dialog.Show)
            For Each button In {"request_lock_button", "help_button"}
                ' Each button's handler is expected to end in a Win32Exception from opening its
                ' web page, which PerformClick lets through unwrapped.
                Assert.Throws(Of ComponentModel.Win32Exception)(Sub() CType(dialog.Controls(button), Button).PerformClick())
            Next
            ' The caption-bar help button is reached through the protected OnHelpButtonClicked;
            ' Invoke wraps the handler's exception in a TargetInvocationException, which is why
            ' the test looks at InnerException.
            Dim helpClicked = GetType(Form).GetMethod("OnHelpButtonClicked", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim failure As Exception = Nothing
            Dim shown = Boxes(Sub() failure = Record.Exception(Sub() helpClicked.Invoke(dialog, {New ComponentModel.CancelEventArgs()})))
            ' The box shown before the page opens has an empty caption, so the recorded line
            ' starts with the colon that Boxes inserts.
            Assert.Equal({": License Manager Build Date :(LM=03/06/23)"}, shown)
            Assert.IsType(Of ComponentModel.Win32Exception)(failure.InnerException)
        End Using
    End Sub

    <Fact>
    Public Sub Read_only_boxes_hand_the_focus_to_the_email_box()
        ClearRegistry()
        Using dialog As New m_serial()
            Boxes(AddressOf dialog.Show)
            dialog.Controls("lock_number").Focus()
            ' The email box is expected to hold the focus once a read-only product box has been
            ' given it.
            dialog.Controls("dt_editbox").Focus()
            Assert.True(dialog.Controls("login_email").Focused)
        End Using
    End Sub

End Class
