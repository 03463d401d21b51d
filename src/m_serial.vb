Public Class m_serial

    ''' <summary>
    ''' Every registry read and write in this class passes this path unchanged to
    ''' My.Computer.Registry. The path sits under the current user hive, so each Windows user has
    ''' separate lock settings.
    ''' </summary>
    Public G_REGISTRY_PATH As String = "HKEY_CURRENT_USER\Software\AlriFen"

    ''' <summary>
    ''' This fallback date text is used wherever a date is missing or cannot be parsed.
    ''' m_date_format turns any string that fails IsDate into this value, so an unreadable expiry
    ''' date compares as earlier than today and is treated as expired.
    ''' </summary>
    Public G_DATE_JAN_2000 As String = "January 1, 2000"
    Public G_NEWLINEFEED As String = vbCrLf
    ''' <summary>
    ''' m_cp_cloud_key_read_to_obj sets this to "True" or "Error". The status routine tests this
    ''' field instead of the function's return value, so it must be refreshed by a read before it is
    ''' tested.
    ''' </summary>
    Public G_KEY_FILE_EXISTS As String
    ''' <summary>
    ''' m_cp_cloud_key_lock_read_to_obj sets this to "True" or "Error". It is tested twice: once
    ''' when deciding whether anyone holds the lock, and again after the browser call to confirm
    ''' that the server created or updated the lock file.
    ''' </summary>
    Public G_LOCK_FILE_EXISTS As String

    Public G_DATE_ACTIVATED As String
    ''' <summary>
    ''' m_get_build_date sets this. It is reset to its default on each call before readme.txt is
    ''' read, so a missing file or a short file leaves the default in place.
    ''' </summary>
    Public G_BUILD_DATE As String


    ''' <summary>
    ''' These four fields come from fixed line positions of the downloaded key file. They hold
    ''' meaningful values only after a successful key read; otherwise they keep whatever an earlier
    ''' read left, or Nothing.
    ''' </summary>
    Public G_COMPANY_IN_KEY As String
    Public G_CUST_NO_IN_KEY As String
    Public G_COUNTRY_IN_KEY As String
    Public G_MANAGER_IN_KEY As String

    ''' <summary>
    ''' Login email has three sources: the registry, the lock file, and NEW. NEW is what the user
    ''' typed this session, or the registry value when nothing was typed.
    ''' </summary>
    Public G_LOGIN_EMAIL_IN_REGISTRY As String
    Public G_LOGIN_EMAIL_IN_LOCK_FILE As String
    ''' <summary>
    ''' The login_email LostFocus handler sets this after validation, storing the cleaned address,
    ''' or "?" when the box is blank. If it is still empty when the status routine runs, the
    ''' registry email is copied in.
    ''' </summary>
    Public G_LOGIN_EMAIL_NEW As String

    ''' <summary>
    ''' The initial "Cloud" only matters before m_cp_cloud_lock_registry_read_all runs, because that
    ''' routine overwrites this field.
    ''' </summary>
    Public G_LOCK_TYPE_IN_REGISTRY As String = "Cloud"
    Public G_LOCK_TYPE_IN_LOCK_FILE As String

    Public G_LOCK_NUMBER_IN_REGISTRY As String
    Public G_LOCK_NUMBER_IN_LOCK_FILE As String
    ''' <summary>
    ''' The lock_number LostFocus handler sets this to the cleaned number once it has been accepted.
    ''' The status routine uses it to build the key and lock file URLs and the activation query
    ''' string, and falls back to the registry number when it is empty.
    ''' </summary>
    Public G_LOCK_NUMBER_NEW As String

    Public G_LICENSE_TYPE_IN_REGISTRY As String
    Public G_LICENSE_TYPE_IN_KEY As String

    Public G_EXPIRY_DATE_IN_REGISTRY As String
    Public G_EXPIRY_DATE_IN_KEY As String

    Public G_MES_EXPIRY_DATE_IN_REGISTRY As String
    Public G_MES_EXPIRY_DATE_IN_KEY As String

    ''' <summary>
    ''' These registry totals are filled as a side effect of reading the products code. Each one
    ''' holds the result of Val on a single character, so a stored digit comes back as text such as
    ''' "0" or "1".
    ''' </summary>
    Public G_DT_TOTAL_IN_REGISTRY As String
    Public G_ST_TOTAL_IN_REGISTRY As String
    Public G_3D_TOTAL_IN_REGISTRY As String
    Public G_DE_TOTAL_IN_REGISTRY As String
    Public G_RC_TOTAL_IN_REGISTRY As String

    ''' <summary>
    ''' These key-file totals drive the per-product loop. A value of exactly "0" marks that product
    ''' as not purchased.
    ''' </summary>
    Public G_DT_TOTAL_IN_KEY As String
    Public G_ST_TOTAL_IN_KEY As String
    Public G_3D_TOTAL_IN_KEY As String
    Public G_DE_TOTAL_IN_KEY As String
    Public G_RC_TOTAL_IN_KEY As String

    ''' <summary>
    ''' The check frequency is read from both sources, but the key-file value replaces the registry
    ''' value once a key file is found.
    ''' </summary>
    Public G_CHECK_FREQUENCY_IN_REGISTRY As String
    Public G_CHECK_FREQUENCY_IN_KEY As String

    ''' <summary>
    ''' These login status fields hold "Activated", "Returned", "Reset", "Unknown" or blank. The
    ''' activate/return rules compare the lock-file value with the registry value.
    ''' </summary>
    Public G_LOGIN_STATUS_IN_REGISTRY As String
    Public G_LOGIN_STATUS_IN_LOCK_FILE As String

    Public G_LOGIN_NAME_IN_REGISTRY As String
    Public G_LOGIN_NAME_IN_LOCK_FILE As String

    Public G_CAD_RELEASE_IN_REGISTRY As String
    Public G_CAD_RELEASE_IN_KEY As String

    ''' <summary>
    ''' The login time stamp is the 17-character stamp made by m_getvar. If the registry stamp
    ''' equals the lock-file stamp, this computer made the last change to the lock.
    ''' </summary>
    Public G_LOGIN_TIME_STAMP_IN_REGISTRY As String
    Public G_LOGIN_TIME_STAMP_IN_LOCK_FILE As String

    Public G_LAST_CHECK_DATE_TIME_IN_REGISTRY As String

    ''' <summary>
    ''' This build tag is appended to the activation URL as raw text, with no parameter name in
    ''' front of it. The small help button also shows it.
    ''' </summary>
    Public G_LICENSE_MANAGER_BUILD_DATE As String = "(LM=03/06/23)"

    ''' <summary>
    ''' The form Load handler runs the full status check in "mserial" mode, which fills the dialog
    ''' boxes from the registry and web data.
    ''' </summary>
    Private Sub m_serial_dialog_actions_new(sender As Object, e As EventArgs) Handles MyBase.Load

        ' This error trap covers everything the status routine calls, for example a CInt on a
        ' non-numeric date string, or a key file with too few lines. Any such error shows its
        ' description and then End stops the whole process.
        On Error GoTo err_trap

        '- check the cloud key status
        '-------------------------------------------
        m_cp_cloud_key_status("mserial")
        Exit Sub

err_trap:
        MsgBox("An error occurred: " & Err.Description)
        End

    End Sub

    ''' <summary>
    ''' Downloads the key file for one lock and copies its values into the G_*_IN_KEY fields. It
    ''' returns "success", or "" when the file cannot be read. The file URL is the fixed base plus
    ''' the uppercased "type-number.KEY"; for example, type "Cloud" with number "ab12" gives a name
    ''' ending in "CLOUD-AB12.KEY".
    ''' </summary>
    Public Function m_cp_cloud_key_read_to_obj(llock_type As String, llock_number As String) As String
        '*****************************************************************************************************************
        '*  Purpose:  Reads cloud key file from Web Server and writes current key values to the object
        '*  Called By:  m_cp_cloud_key_status
        '*****************************************************************************************************************
        Dim retval As String = ""
        Dim content As String = ""
        Dim web_address As String = "https://licensing.example/product_license/"
        Dim filelines() As String
        Dim filnm As String
        Dim filtyp As String = ".KEY"

        If llock_number = "" Or llock_number = "?" Then
            retval = ""
        End If
        ' UCase wraps only the file-name part, so the base address keeps its own case. The lock
        ' type and number are uppercased, which matches the form returned by
        ' m_cp_is_lock_number_valid.
        filnm = web_address & UCase(llock_type & "-" & llock_number & filtyp)

        ' m_read_web_file returns "" for any WebException, so a missing file, a server error and
        ' having no network all end in the same "Error" state.
        content = m_read_web_file("cloud_key", filnm)
        If content = "" Then
            retval = ""
            G_KEY_FILE_EXISTS = "Error"
        ElseIf Mid(content, 1, 9) = "<!DOCTYPE" Then
            retval = ""
            G_KEY_FILE_EXISTS = "Error"
        Else
            G_KEY_FILE_EXISTS = "True"

            ' Line endings are normalised to a single CR before splitting. CRLF must be replaced
            ' first; otherwise the LF step would leave CR CR pairs and the split would produce
            ' empty lines that shift every index below.
            content = Replace(content, vbCrLf, vbCr)
            content = Replace(content, vbLf, vbCr)

            filelines = Split(content, vbCr)

            ' Each line keeps only the text from column 27 onward, so the first 26 characters of
            ' every line are treated as a label. A line shorter than 27 characters gives an empty
            ' value.
            Dim value_lines(filelines.Length - 1) As String
            For i As Integer = 0 To filelines.Length - 1
                value_lines(i) = Mid(filelines(i), 27)
            Next
            filelines = value_lines

            G_COMPANY_IN_KEY = filelines(1)
            G_CUST_NO_IN_KEY = filelines(2)
            G_COUNTRY_IN_KEY = filelines(3)
            G_MANAGER_IN_KEY = filelines(4)

            G_LICENSE_TYPE_IN_KEY = filelines(6)
            G_EXPIRY_DATE_IN_KEY = filelines(9)
            G_CAD_RELEASE_IN_KEY = filelines(10)
            G_MES_EXPIRY_DATE_IN_KEY = filelines(11)
            G_DT_TOTAL_IN_KEY = filelines(12)
            G_ST_TOTAL_IN_KEY = filelines(13)
            G_3D_TOTAL_IN_KEY = filelines(14)
            G_DE_TOTAL_IN_KEY = filelines(15)
            G_RC_TOTAL_IN_KEY = filelines(16)
            G_CHECK_FREQUENCY_IN_KEY = filelines(17)

            ' "success" is returned only on this branch. Callers in this class test
            ' G_KEY_FILE_EXISTS instead, so the return value is informational.
            retval = "success"
        End If
        Return retval

    End Function
    ''' <summary>
    ''' Works the same way as the key read, but for the ".LOCK" file, and fills the G_*_IN_LOCK_FILE
    ''' fields. The lock file records who last activated or returned the lock, so it decides whether
    ''' this computer may take it.
    ''' </summary>
    Public Function m_cp_cloud_key_lock_read_to_obj(llock_type As String, llock_number As String) As String
        '*****************************************************************************************************************
        '*  Purpose:  Reads cloud key lock file from Web Server and writes current key values to the object
        '*  Called By: m_cp_cloud_key_status
        '*****************************************************************************************************************
        Dim retval As String = ""
        Dim content As String = ""
        Dim web_address As String = "https://licensing.example/product_license/"
        Dim filelines() As String
        Dim filnm As String
        Dim filtyp As String = ".LOCK"

        If llock_number = "" Or llock_number = "?" Then
            retval = ""
        End If
        filnm = web_address & UCase(llock_type & "-" & llock_number & filtyp)

        content = m_read_web_file("cloud_lock", filnm)

        If content = "" Then
            retval = ""
            ' A missing lock file is not an error in itself: the status routine reads it as
            ' "nobody holds this lock" and allows activation.
            G_LOCK_FILE_EXISTS = "Error"

        ElseIf Mid(content, 1, 9) = "<!DOCTYPE" Then
            retval = ""
            G_LOCK_FILE_EXISTS = "Error"
        Else
            G_LOCK_FILE_EXISTS = "True"

            content = Replace(content, vbCrLf, vbCr)
            content = Replace(content, vbLf, vbCr)

            filelines = Split(content, vbCr)

            Dim value_lines(filelines.Length - 1) As String
            For i As Integer = 0 To filelines.Length - 1
                value_lines(i) = Mid(filelines(i), 27)
            Next
            filelines = value_lines

            G_LOCK_TYPE_IN_LOCK_FILE = filelines(6)
            G_LOCK_NUMBER_IN_LOCK_FILE = filelines(7)
            G_LOGIN_STATUS_IN_LOCK_FILE = filelines(8)
            G_LOGIN_NAME_IN_LOCK_FILE = filelines(9)
            G_LOGIN_TIME_STAMP_IN_LOCK_FILE = filelines(10)
            G_LOGIN_EMAIL_IN_LOCK_FILE = filelines(11)

            retval = "success"
        End If
        Return retval

    End Function

    ''' <summary>
    ''' Decides the license state for one call mode and acts on it. "mserial" fills the dialog;
    ''' "activate_license" and "return_license" may start the browser flow and then end the program;
    ''' "check_product_is_ok_to_run" reports one product result. The status is built as a string
    ''' that moves through several stages: validation, key found, lock decision, expiry, browser
    ''' result. At the end every failing status collapses to "fail", and any other status is
    ''' returned as it is.
    ''' </summary>
    Function m_cp_cloud_key_status(ltyp As String) As String
        '****************************************************************************************
        '*  Purpose: Checks the Cloud Key file and Cloud Key Lock file to determine validity status of license
        '****************************************************************************************
        Dim retval As String

        ' Read key lock file and key, and set status to one of the following-
        ' No Internet - Changes should not be saved
        ' Cloud Key File does not exist
        ' Cloud Key File exists - Expired
        ' Cloud Key Lock does not exist -  OK -set to available state if User Enters Lock Number
        ' Cloud Key Lock exists - Activated by this user
        ' Cloud Key Lock exists - Activated by other user - Cannot be used by this user
        ' Cloud Key Lock exists - Returned - Available

        Dim default_action As String = "cloud_key_read_needed"
        Dim local_llock_type As String
        Dim local_llock_number As String
        Dim local_llogin_status As String
        Dim local_llogin_name As String
        Dim local_llogin_email As String = ""
        Dim local_llogin_time_stamp As String
        Dim local_llast_check_date_time As String
        Dim local_expiry_date As String
        Dim local_mes_expiry_date As String
        Dim local_dt_total As String
        Dim local_st_total As String
        Dim local_3d_total As String
        Dim local_de_total As String
        Dim local_rc_total As String
        Dim local_cad_release As String
        Dim local_build_date As String
        Dim local_web_app_name As String
        Dim local_llicense_type As String
        Dim local_license_status As String

        Dim key_company As String
        Dim key_cust_no As String
        Dim key_country As String
        Dim key_manager As String
        Dim key_llicense_type As String
        Dim local_check_frequency As String
        Dim key_mes_expiry_date As String

        Dim key_dt_total As String
        Dim key_st_total As String
        Dim key_3d_total As String
        Dim key_de_total As String
        Dim key_rc_total As String

        Dim key_action As String
        Dim lock_action As String
        Dim key_lock_action As String 'okay to use registry this time, cloud_key_read_needed
        Dim key_lock_existence As String
        Dim key_lock_llock_type As String
        Dim key_lock_llock_number As String
        Dim local_status As String
        Dim prompt_text As String
        Dim product_description As String
        Dim lock_login_name As String = ""
        Dim lock_login_time_stamp As String
        Dim lock_login_email As String = ""

        '- initialise variables to a blank string
        '* Otherwise the compiler will give warnings as it dos not see these assigned.
        ' Seems to affect only strings, not integers or booleans.
        '----------------------------------------
        Dim product_name As String
        Dim local_dt_ok_to_run As String
        Dim local_st_ok_to_run As String

        Dim local_3d_ok_to_run As String
        Dim local_de_ok_to_run As String
        Dim local_rc_ok_to_run As String
        Dim ok_to_build As String

        Dim local_dt_is_ok_to_install As String
        Dim local_st_is_ok_to_install As String
        Dim local_3d_is_ok_to_install As String
        Dim local_de_is_ok_to_install As String
        Dim local_rc_is_ok_to_install As String

        Dim key_dt_ok_to_run As String = "0"
        Dim key_st_ok_to_run As String = "0"
        Dim key_3d_ok_to_run As String = "0"
        Dim key_de_ok_to_run As String = "0"
        Dim key_rc_ok_to_run As String = "0"

        Dim key_dt_is_ok_to_install As String
        Dim key_st_is_ok_to_install As String
        Dim key_3d_is_ok_to_install As String
        Dim key_de_is_ok_to_install As String
        Dim key_rc_is_ok_to_install As String

        ' Both expiry dates start at the fallback date, so the display and the date checks still
        ' have a parseable value when neither the registry branch nor the key branch sets them.
        local_expiry_date = G_DATE_JAN_2000
        local_mes_expiry_date = G_DATE_JAN_2000
        key_llicense_type = G_DATE_JAN_2000
        key_mes_expiry_date = G_DATE_JAN_2000

        local_check_frequency = ""
        local_status = ""

        If ltyp = "mserial" Then
        Else
        End If

        ' For activate and return, the two LostFocus handlers are called directly. This
        ' re-validates whatever is in the boxes, because the user can click a button without ever
        ' leaving a box. A blank or "?" value turns ltyp into a do_nothing sentinel, and the
        ' routine returns before any registry or web access.
        If m_member(ltyp, {"activate_license", "return_license"}) Then
            m_serial_dialog_actions_login_email()
            If m_member(G_LOGIN_EMAIL_NEW, {"", "?"}) Then
                m_error_msg(3205, "Require a valid User Login Email address")
                ltyp = "do_nothing_no_valid_login_email"
            Else
                m_serial_dialog_actions_lock_number()
                If m_member(G_LOCK_NUMBER_NEW, {"", "?"}) Then
                    m_error_msg(3200, "Please paste in your Cloud Lock Number")
                    ltyp = "do_nothing_no_valid_lock_number"

                End If
            End If
        End If

        If m_member(ltyp, {"do_nothing_no_valid_login_email", "do_nothing_no_valid_lock_number"}) Then
            ' local_status is still "" here. The button handlers ignore the result, so the error
            ' messages already shown are the only feedback.
            Return local_status
        End If

        ' Registry read
        '----------------------------------
        m_cp_cloud_lock_registry_read_all("all")
        local_status = "lock_number_found_in_registry"

        ' Precedence: a value accepted from the dialog this session wins, and the stored value is
        ' used only when nothing was accepted.
        If String.IsNullOrEmpty(G_LOGIN_EMAIL_NEW) Then
            G_LOGIN_EMAIL_NEW = G_LOGIN_EMAIL_IN_REGISTRY
        End If
        If String.IsNullOrEmpty(G_LOCK_NUMBER_NEW) Then
            G_LOCK_NUMBER_NEW = G_LOCK_NUMBER_IN_REGISTRY
        End If
        local_llogin_email = G_LOGIN_EMAIL_NEW
        local_llock_type = G_LOCK_TYPE_IN_REGISTRY

        local_llock_number = G_LOCK_NUMBER_NEW
        ' This validity chain is checked in order and the first match wins. Every branch except
        ' the last sets a status that is later mapped to "fail", and those branches skip all web
        ' access. For example, an empty number with lock type "USB" gets the USB-specific message,
        ' not the generic paste prompt.
        If local_llock_type = "USB" And local_llock_number = "" Then
            m_error_msg(3208, "AlriFen USB Lock Not found")
            local_status = "lock_number_in_registry_is_nil"

        ElseIf local_llock_type = "Network" And local_llock_number = "" Then
            m_error_msg(3212, "AlriFen Network Lock Not found")
            local_status = "lock_number_in_registry_is_nil"

        ElseIf local_llock_number = "" Or local_llock_number = "?" Then
            m_error_msg(3200, "Please paste in your Cloud Lock Number")
            local_status = "lock_number_in_registry_is_nil"

        ElseIf local_llock_type = "Cloud" And m_cp_is_lock_number_valid(local_llock_type, local_llock_number) = "false" Then
            m_error_msg(3201, "Invalid Cloud Lock Number format" & G_NEWLINEFEED & G_NEWLINEFEED & "'" & local_llock_number & "'")
            local_status = "lock_number_in_registry_is_invalid"

        Else
            ' Registry values become the baseline. If a key file is found, its expiry dates, check
            ' frequency and CAD release replace these values below.
            local_llogin_status = G_LOGIN_STATUS_IN_REGISTRY
            local_llogin_name = G_LOGIN_NAME_IN_REGISTRY
            local_llogin_time_stamp = G_LOGIN_TIME_STAMP_IN_REGISTRY

            local_expiry_date = G_EXPIRY_DATE_IN_REGISTRY
            local_mes_expiry_date = G_MES_EXPIRY_DATE_IN_REGISTRY
            local_check_frequency = G_CHECK_FREQUENCY_IN_REGISTRY
            local_llast_check_date_time = G_LAST_CHECK_DATE_TIME_IN_REGISTRY

            local_dt_total = G_DT_TOTAL_IN_REGISTRY
            local_st_total = G_ST_TOTAL_IN_REGISTRY
            local_3d_total = G_3D_TOTAL_IN_REGISTRY
            local_de_total = G_DE_TOTAL_IN_REGISTRY
            local_rc_total = G_RC_TOTAL_IN_REGISTRY

            ' Check if Cloud Key file exists
            '-----------------------------------------

            default_action = "cloud_key_read_needed"
            ' The function's return value is ignored, and G_KEY_FILE_EXISTS is tested instead.
            ' Because this call always runs first, the flag reflects this lock and not an earlier
            ' one.
            m_cp_cloud_key_read_to_obj(local_llock_type, local_llock_number)
            If G_KEY_FILE_EXISTS = "Error" Then ', meaning that no Cloud (Web) Key File exists
                If local_llock_type = "USB" Then
                    m_error_msg(3209, "Cannot find USB Lock License\n\n - If your Internet connection is working then \n\nplease contact AlriFen Support www.licensing.example")
                    local_status = "cloud_key_not_found"
                ElseIf local_llock_type = "Network" Then
                    m_error_msg(3211, "Cannot find Network Lock License\n\n - If your Internet connection is working then \n\nplease contact AlriFen Support www.licensing.example")
                    local_status = "cloud_key_not_found"
                Else
                    ' default_action is set to "cloud_key_read_needed" just above, so the message
                    ' reads "Cloud", and the lock-file download further down is the branch that
                    ' runs.
                    If default_action = "cloud_key_read_needed" Then
                        prompt_text = "Cloud"
                    Else
                        prompt_text = "Local"
                    End If
                    m_error_msg(3202, "Cannot find " & prompt_text & " License " & UCase(local_llock_type) & "-" & local_llock_number _
                                & G_NEWLINEFEED & G_NEWLINEFEED & "If your Internet connection is working then" & G_NEWLINEFEED & G_NEWLINEFEED _
                                & "please contact AlriFen Support www.licensing.example")
                    local_status = "cloud_key_not_found"
                End If
            Else
                ' The key file was found. Its company, customer and product totals are copied into
                ' locals, and its dates override the registry values used for the expiry checks
                ' and for the activation URL.
                local_status = "cloud_key_found"
                key_company = G_COMPANY_IN_KEY
                key_cust_no = G_CUST_NO_IN_KEY
                key_country = G_COUNTRY_IN_KEY
                key_manager = G_MANAGER_IN_KEY
                key_llicense_type = G_LICENSE_TYPE_IN_KEY
                local_expiry_date = G_EXPIRY_DATE_IN_KEY
                local_cad_release = G_CAD_RELEASE_IN_KEY
                local_check_frequency = G_CHECK_FREQUENCY_IN_KEY
                local_mes_expiry_date = G_MES_EXPIRY_DATE_IN_KEY

                key_dt_total = G_DT_TOTAL_IN_KEY
                key_st_total = G_ST_TOTAL_IN_KEY
                key_3d_total = G_3D_TOTAL_IN_KEY
                key_de_total = G_DE_TOTAL_IN_KEY
                key_rc_total = G_RC_TOTAL_IN_KEY

                ' Is there a Key Lock to retrieve current key file status?
                '-------------------------------------------------------------------------
                If default_action = "cloud_key_read_needed" Then
                    ' key_lock_action receives "success" or "" from the lock read, and the
                    ' existence test that follows uses G_LOCK_FILE_EXISTS, not this result.
                    key_lock_action = m_cp_cloud_key_lock_read_to_obj(local_llock_type, local_llock_number)
                Else
                    key_lock_action = "ok_to_use_registry_this_time"
                End If

                If G_LOCK_FILE_EXISTS = "Error" Then ', it does not.
                    ' With no lock file, lock_action and the lock time stamp are set to "fail".
                    ' These markers cannot equal a real registry stamp, so the stamp comparisons
                    ' below cannot match by accident.
                    local_status = "no_cloud_key_lock_found"
                    lock_action = "fail"
                    lock_login_time_stamp = "fail"
                Else 'It does but we may not need it.

                    If key_lock_action = "ok_to_use_registry_this_time" Then
                        '   We are connected but we do not have an Internet Key Lock file because it is recently being activated.
                        '   So use the registy this time only - we will get the lock Key file this time on the next read.
                        '----------------------------------------------------------------------------------------------------------------
                        local_status = "ok_to_use_registry_this_time"

                        ' Both branches copy the same six lock-file fields. Only the status text
                        ' differs, and that text is replaced by the activate/return decision or by
                        ' the expiry checks later on.
                        key_lock_llock_type = G_LOCK_TYPE_IN_LOCK_FILE
                        key_lock_llock_number = G_LOCK_NUMBER_IN_LOCK_FILE
                        lock_action = G_LOGIN_STATUS_IN_LOCK_FILE
                        lock_login_name = G_LOGIN_NAME_IN_LOCK_FILE
                        lock_login_time_stamp = G_LOGIN_TIME_STAMP_IN_LOCK_FILE
                        lock_login_email = G_LOGIN_EMAIL_IN_LOCK_FILE

                    Else ' We are retrieving from the web
                        '--------------------------------------
                        local_status = "cloud_key_lock_found"
                        key_lock_llock_type = G_LOCK_TYPE_IN_LOCK_FILE
                        key_lock_llock_number = G_LOCK_NUMBER_IN_LOCK_FILE
                        lock_action = G_LOGIN_STATUS_IN_LOCK_FILE
                        lock_login_name = G_LOGIN_NAME_IN_LOCK_FILE
                        lock_login_time_stamp = G_LOGIN_TIME_STAMP_IN_LOCK_FILE
                        lock_login_email = G_LOGIN_EMAIL_IN_LOCK_FILE

                    End If
                End If

                ' Key and Lock exist - Do we have to Activate or Return the key?
                '----------------------------------------------------------------------
                If ltyp = "activate_license" Then
                    ' Lock found on web? If not, we are free to activate
                    '-------------------------------------------------------
                    If local_status = "no_cloud_key_lock_found" Then
                        local_status = "ok_to_activate"

                        ' Key Lock found on web but it has previously been returned by this user or default or was reset by Admin?
                        '--------------------------------------------------------------------------------------------------------
                    ElseIf m_member(lock_action, {"", "Returned", "Reset"}) Then
                        local_status = "ok_to_activate"

                        ' Key Lock found on web but it is a USB or Network Lock?
                        '-------------------------------------------------------
                    ElseIf local_llock_type = "USB" Or local_llock_type = "Network" Then
                        local_status = "ok_to_activate"

                        ' Key Lock found on web but it was activated by this user in the last 24 hours?
                        '------------------------------------------------------------------------------
                    ElseIf lock_login_time_stamp = local_llogin_time_stamp Then
                        local_status = "ok_to_activate"

                        ' Key Lock found but one of the three login users variables is blank
                        '----------------------------------------------------------------------
                    ElseIf local_llogin_status = "" Or local_llogin_name = "" Or local_llogin_email = "" Then
                        local_status = "activate_failed"

                        ' Although previously returned, last returned by this OS user - we can reactivate - but only one at a time please.
                        ' Need to think about the case where two different users launch at the same time.
                        '----------------------------------------------------------------------------------------------------------------
                        If local_llogin_status = "Returned" And lock_login_name = local_llogin_name And lock_login_email = local_llogin_email Then
                            local_status = "ok_to_activate"
                        Else
                            local_status = "activate_failed"
                        End If
                    End If

                    ' On success, new local values are prepared: status Activated, the current OS
                    ' user, a fresh time stamp and the registry email. They go into the URL now,
                    ' but they reach the registry only after the server confirms the change.
                    If local_status = "ok_to_activate" Then
                        local_llogin_status = "Activated"
                        local_llogin_name = m_cp_calc_login_name()
                        local_llogin_time_stamp = m_date_time_now_julian()
                        local_llast_check_date_time = local_llogin_time_stamp
                        local_llogin_email = m_cp_cloud_lock_registry_read_write_login_email("read_from_registry", "")
                    Else
                        local_status = "activate_failed"
                        ' The message quotes the lock file's email and login name, which identify
                        ' the current holder of the lock.
                        m_error_msg(3203, "Cloud lock activation failed" & G_NEWLINEFEED & G_NEWLINEFEED & "Already Activated by " & lock_login_email _
                                    & " on " & lock_login_name _
                                    & G_NEWLINEFEED & G_NEWLINEFEED & "Please ask the other User to return their lock and then Retry")

                    End If

                    ' Return Key File - Do we have to just Return it?
                    '-------------------------------------------------------------------------------------------
                ElseIf ltyp = "return_license" Then
                    ' Lock found on web? If not, reset all local web values set values to default except we do not consider the local company and login user for key lock.
                    '----------------------------------------------------------------------------------------------------------------------------------------------------
                    If local_status = "no_cloud_key_lock_found" Then
                        local_status = "ok_to_return"

                        ' Key Lock found but Lock Login status is blank or has been returned or has been reset by Admin, so no need to return again.
                        '-------------------------------------------------------------------------------------------------------------------------------
                    ElseIf m_member(lock_action, {"", "Returned", "Reset"}) Then
                        local_status = "ok_to_return"

                        ' Key Lock found but it was returned by this user in the last 24 hours?
                        '------------------------------------------------------------------------------
                    ElseIf lock_login_time_stamp = local_llogin_time_stamp Then
                        local_status = "ok_to_return"

                        ' Key Lock found but one of the three login users variables is blank
                        '----------------------------------------------------------------------
                    ElseIf local_llogin_status = "" Or local_llogin_name = "" Or local_llogin_email = "" Then
                        local_status = "return_failed"

                        ' Although previously returned, last returned by this OS user - we can reactivate - but only one at a time please.
                        ' Need to think about the case where two different users launch at the same time.
                        '----------------------------------------------------------------------------------------------------------------
                    ElseIf local_llogin_status = "Returned" And lock_login_name = local_llogin_name And lock_login_email = local_llogin_email Then
                        local_status = "ok_to_return"
                    Else
                        local_status = "return_failed"
                    End If

                    If local_status = "ok_to_return" Then
                        local_llogin_status = "Returned"
                        local_llogin_name = m_cp_calc_login_name()
                        local_llogin_time_stamp = m_date_time_now_julian()
                        local_llast_check_date_time = local_llogin_time_stamp
                        local_llogin_email = m_cp_cloud_lock_registry_read_write_login_email("read_from_registry", "")
                    Else
                        local_status = "return_failed"
                        m_error_msg(3204, "Return license to the cloud failed" & G_NEWLINEFEED & G_NEWLINEFEED & "Already Activated by " & lock_login_email _
                                    & " on " & lock_login_name _
                                    & G_NEWLINEFEED & G_NEWLINEFEED & "Please ask the other User to return their lock and then Retry")
                    End If

                End If

                ' We have finished activating or returning, so just display the unprocessed things for the original Start or Check
                '------------------------------------------------------------------------------------------------------------------

                If Not (ltyp = "activate_license" Or ltyp = "ok_to_activate" Or ltyp = "return_license" Or ltyp = "ok_to_return") Then

                    If G_LOCK_FILE_EXISTS = "Error" Then
                        ' For the case of "no_cloud_key_lock_found"- use the registry values for the lock values
                        '-----------------------------------------------------------------------------------------
                        lock_action = local_llogin_status
                        lock_login_name = local_llogin_name
                        lock_login_time_stamp = local_llogin_time_stamp
                        lock_login_email = local_llogin_email
                    End If
                End If

                ' Activate or Return the license if we have been asked to, and calculate ok_to_run for each product.
                '-------------------------------------------------------------------------------------------------------------------
                If ltyp = "activate_license" And local_status = "ok_to_activate" Then
                    ok_to_build = "valid_license"
                ElseIf ltyp = "return_license" And local_status = "ok_to_return" Then
                    ok_to_build = "valid_license"
                ElseIf local_llock_type = "USB" Or local_llock_type = "Network" Then
                    ok_to_build = "valid_license"
                ElseIf local_llogin_time_stamp = "" Then
                    ok_to_build = "no_valid_license"
                ElseIf lock_login_time_stamp = local_llogin_time_stamp Then
                    ok_to_build = "valid_license"
                ElseIf local_llogin_status = "" Or local_llogin_name = "" Or local_llogin_email = "" Then
                    ok_to_build = "no_valid_license"
                ElseIf local_llogin_status = "Returned" And lock_login_name = local_llogin_name And lock_login_email = local_llogin_email Then
                    ok_to_build = "valid_license"
                Else
                    ok_to_build = "no_valid_license"
                End If

                ' Add suffix to ll status
                '--------------------------------------------------------
                If local_status = "activate_failed" Then ' We will already have filled in the existing login status, email, user and time stamp
                    local_status = local_status
                ElseIf local_status = "return_failed" Then ' We will already have filled in the existing login status, email, user and time stamp
                    local_status = local_status

                ElseIf m_cp_cloud_license_date_ok_to_run(local_expiry_date) = "license_expired" Then
                    local_status = "license_expired"
                ElseIf m_cp_cloud_build_date_ok_to_run(local_mes_expiry_date) = "mes_expired" Then
                    local_status = "mes_expired"
                ElseIf ok_to_build = "no_valid_license" Then
                    local_status = "no_valid_license"
                Else
                    local_status = local_status
                End If

                ' Reset Registry now if we have just figured out that the license has expired here and by script for efficiency
                ' This sets the license status in the registry to Returned
                '---------------------------------------------------------------------------------------------------------------------------
                If local_status = "license_expired" Or local_status = "mes_expired" Then
                    m_cp_cloud_lock_registry_write_reset()
                End If

                ' First convert ok_to_run into a DRAFT STEEL REBAR or BUILD result
                '-------------------------------------------------------------------------------------------------------------------------
                Dim case_val As String

                '* Keeping this simple for initial testing
                '* These values should come from the Cloud Key File.
                '
                Dim prds As String() = {"dt", "st", "3d", "de", "rc"}
                lock_login_name = lock_login_name
                lock_login_email = lock_login_email

                ' After an activate or return failure the loop is skipped, so every
                ' key_*_ok_to_run keeps its initial "0".
                If local_status <> "activate_failed" And local_status <> "return_failed" Then

                    For Each product_name In prds
                        Dim local_sub_llicense_type As String


                        ' Set Real DRAFT STEEL or REBAR running license types
                        '-------------------------------------------------------------------------

                        If product_name = "dt" Then
                            local_sub_llicense_type = key_dt_total
                        ElseIf product_name = "st" Then
                            local_sub_llicense_type = key_st_total
                        ElseIf product_name = "3d" Then
                            local_sub_llicense_type = key_3d_total
                        ElseIf product_name = "de" Then
                            local_sub_llicense_type = key_de_total
                        ElseIf product_name = "rc" Then
                            local_sub_llicense_type = key_rc_total
                        Else
                            local_sub_llicense_type = key_dt_total
                        End If
                        ' The status text for each product is chosen in order, and the first match
                        ' wins. A total of "0" or the license type "Archive" gives "Not
                        ' purchased"; then expiry and MES expiry are checked; then lock ownership.
                        ' Ownership gives "Available" when the lock was returned or reset or no
                        ' lock file exists, "Activated on this computer" for USB/Network or a
                        ' valid license, or the other holder's email and login name.
                        If local_sub_llicense_type = "0" Or key_llicense_type = "Archive" Then
                            local_llicense_type = "Not purchased"
                        ElseIf m_cp_cloud_license_date_ok_to_run(local_expiry_date) = "license_expired" Then
                            local_llicense_type = "License has Expired"
                        ElseIf m_cp_cloud_build_date_ok_to_run(local_mes_expiry_date) = "mes_expired" Then
                            local_llicense_type = "Product cannot run on this upgrade"
                        ElseIf local_sub_llicense_type = "0" Then
                            local_llicense_type = "Not purchased"
                        ElseIf ok_to_build = "valid_license" And local_status = "no_cloud_key_lock_found" Then
                            local_llicense_type = "Available"
                        ElseIf lock_action = "Returned" Or lock_action = "Reset" Then
                            local_llicense_type = "Available"
                        ElseIf local_llock_type = "USB" Or local_llock_type = "Network" Then
                            local_llicense_type = "Activated on this computer"
                        ElseIf ok_to_build = "valid_license" Then
                            local_llicense_type = "Activated on this computer"
                        ElseIf ok_to_build = "no_valid_license" Then
                            local_llicense_type = "Already Activated by " & lock_login_email & " on " & lock_login_name

                        Else
                            local_llicense_type = "Unknown Error"
                        End If

                        ' If previously returned by this user then show available even if activate/return fails below
                        '----------------------------------------------------------------------------------------------
                        If local_llogin_status = "Returned" And local_llicense_type = "Activated on this computer" Then
                            local_license_status = "Available"
                        ElseIf local_llogin_status = "Returned" And Mid(local_llicense_type, 1, 20) = "Already Activated by" Then
                            local_license_status = "Available"
                        Else
                            local_license_status = local_llicense_type
                        End If

                        ' Convert license status to integer 0 or 1 if we are activating or returning
                        '---------------------------------------------------------------------------------------------
                        If local_status = "ok_to_activate" Or local_status = "ok_to_return" Then
                            If local_license_status = "Activated on this computer" Or local_license_status = "Available" Then
                                local_llicense_type = "1"
                            Else
                                local_llicense_type = "0"
                            End If
                        End If

                        If product_name = "dt" Then
                            key_dt_ok_to_run = local_llicense_type
                        ElseIf product_name = "st" Then
                            key_st_ok_to_run = local_llicense_type
                        ElseIf product_name = "3d" Then
                            key_3d_ok_to_run = local_llicense_type
                        ElseIf product_name = "de" Then
                            key_de_ok_to_run = local_llicense_type
                        ElseIf product_name = "rc" Then
                            key_rc_ok_to_run = local_llicense_type
                        End If
                    Next
                End If

            End If

            '-------------------------------------------------------------------------------------------
            ' Launch license manager if we are activating or returning and we have
            ' come from License Manager Activate or return buttom
            '-------------------------------------------------------------------------------------------
            If ltyp = "activate_license" And local_status = "license_expired" Then
                m_error_msg(4202, "This license has expired - This lock cannot be activated")

            ElseIf ltyp = "activate_license" And local_status = "mes_expired" Then
                m_error_msg(4203, "Your Support and Upgrade agreement has expired - This lock cannot activated")

            ElseIf ltyp = "return_license" And local_status = "license_expired" Then
                m_error_msg(4204, "This license has expired - This lock cannot be returned")

            ElseIf ltyp = "return_license" And local_status = "mes_expired" Then
                m_error_msg(4205, "Your Support and Upgrade agreement has expired - This lock cannot returned")

            End If

            '-------------------------------------------------------------------------------
            ' Assign values for activate and return scripts when launching web server
            '-------------------------------------------------------------------------------

            local_build_date = m_get_build_date()

            local_cad_release = G_CAD_RELEASE_IN_REGISTRY




            ' Communicate with the web server if
            ' (a) We are launching the script from License Manager and we wish to activate or return (ie ok_ to_..)
            ' or (b) the scripts are being launched for any other reason, in the last two seconds
            '---------------------------------------------------------------------------------------------------------------------
            If Not (local_status = "activate_failed" Or local_status = "return_failed" Or ltyp = "startup") And ((local_status = "ok_to_activate") Or (local_status = "ok_to_return")) Then

                If local_status = "ok_to_activate" Then
                    local_web_app_name = "lock_activate.php"
                ElseIf local_status = "ok_to_return" Then
                    local_web_app_name = "lock_return.php"
                Else 'We are not activating, returning or registering, merely reporting. so read only.
                    local_web_app_name = "lock_status.php"
                End If

                ' The values accepted in the dialog this session replace the working email and
                ' lock number, so the server receives what the user entered.
                local_llogin_email = G_LOGIN_EMAIL_NEW
                local_llock_number = G_LOCK_NUMBER_NEW
                ' This opens the default browser on the server script and passes every value as a
                ' query parameter. Only spaces are encoded, by m_html_space, and the build tag is
                ' appended without a name. The client never reads the server's reply; success is
                ' detected only by re-reading the lock file afterwards.
                System.Diagnostics.Process.Start("https://www.licensing.example/product_license/" & local_web_app_name _
                                                 & "?Company=" & m_html_space(G_COMPANY_IN_KEY) _
                                                 & "&LoginName=" & m_html_space(local_llogin_name) _
                                                 & "&LoginTimeStamp=" & m_html_space(local_llogin_time_stamp) _
                                                 & "&LicenseType=" & m_html_space(G_LICENSE_TYPE_IN_KEY) _
                                                 & "&LockType=" & m_html_space(local_llock_type) _
                                                 & "&LockNumber=" & m_html_space(local_llock_number) _
                                                 & "&CADRelease=" & m_html_space(local_cad_release) _
                                                 & "&DT=" & m_html_space(key_dt_ok_to_run) _
                                                 & "&ST=" & m_html_space(key_st_ok_to_run) _
                                                 & "&3D=" & m_html_space(key_3d_ok_to_run) _
                                                 & "&DE=" & m_html_space(key_de_ok_to_run) _
                                                 & "&RC=" & m_html_space(key_rc_ok_to_run) _
                                                 & "&CheckSpam=" & "<CHECK_SPAM_TOKEN>" _
                                                 & "&LoginStatus=" & m_html_space(local_llogin_status) _
                                                 & "&LoginEmail=" & m_html_space(local_llogin_email) _
                                                 & "&BuildDate=" & m_html_space(local_build_date) _
                                                 & "&ExpiryDate=" & m_html_space(local_expiry_date) _
                                                 & "&MES_ExpiryDate=" & m_html_space(local_mes_expiry_date) _
                                                 & "&Custno=" & m_html_space(G_CUST_NO_IN_KEY) _
                                                 & G_LICENSE_MANAGER_BUILD_DATE _
                                                 & "&Country=" & m_html_space(G_COUNTRY_IN_KEY) _
                                                 & "&Manager=" & m_html_space(G_MANAGER_IN_KEY) _
                                                 & "&LoginEmailVerified=" & m_html_space("") _
                                                 & "&CADReleaseChanged=" & m_html_space("") _
                                                 & "&end_of_document=")

                ' wait here 3 seconds to check if we are successful before checking.
                '------------------------------------------------------------------------
                If local_status = "ok_to_activate" Then
                    Me.Hide() 'hides the current form
                    m_wait(CInt(m_cp_cloud_lock_registry_read_write_timeout("read_from_registry", "")))
                    m_cp_cloud_key_lock_read_to_obj(local_llock_type, local_llock_number)
                    ' Activation counts as confirmed when the lock file now exists; its contents
                    ' are not compared with the values that were sent.
                    If G_LOCK_FILE_EXISTS = "Error" Then
                        local_status = "activate_failed"
                    Else
                        local_status = "activate_success"
                    End If
                ElseIf local_status = "ok_to_return" Then
                    ' USB and Network returns count as successful immediately, with no wait and no
                    ' lock-file check.
                    If local_llock_type = "USB" Or local_llock_type = "Network" Then
                        local_status = "return_success"
                    Else
                        Me.Hide() 'hides the current form
                        m_wait(CInt(m_cp_cloud_lock_registry_read_write_timeout("read_from_registry", "")))
                        m_cp_cloud_key_lock_read_to_obj(local_llock_type, local_llock_number)

                        If G_LOCK_FILE_EXISTS = "Error" Then
                            local_status = "return_failed"
                        ElseIf G_LOGIN_STATUS_IN_LOCK_FILE = "" Or G_LOGIN_STATUS_IN_LOCK_FILE = "Returned" Or G_LOGIN_STATUS_IN_LOCK_FILE = "Reset" Then
                            local_status = "return_success"
                        Else
                            local_status = "return_failed"
                        End If
                    End If
                Else
                    local_status = "lock_status_shown_successfully"
                End If

                ' The registry is written only after a confirmed success, so a failed or slow
                ' browser call leaves the previous registry state untouched. The login name write
                ' ignores the value passed in and stores the current OS user. The products write
                ' stores the "1"/"0" results computed in the loop.
                If local_status = "activate_success" Or local_status = "return_success" Then
                    local_llast_check_date_time = local_llogin_time_stamp
                    m_cp_cloud_lock_registry_read_write_login_email("write_to_registry", local_llogin_email)
                    m_cp_cloud_lock_registry_read_write_lock_type("write_to_registry", local_llock_type)
                    m_cp_cloud_lock_registry_read_write_lock_number("write_to_registry", local_llock_number)

                    m_cp_cloud_lock_registry_read_write_login_name("write_to_registry", local_llogin_name)
                    m_cp_cloud_lock_registry_read_write_login_status("write_to_registry", local_llogin_status)

                    m_cp_cloud_lock_registry_read_write_expiry_date("write_to_registry", local_expiry_date)
                    m_cp_cloud_lock_registry_read_write_mes_expiry_date("write_to_registry", local_mes_expiry_date)
                    m_cp_cloud_lock_registry_read_write_check_frequency("write_to_registry", local_check_frequency)
                    m_cp_cloud_lock_registry_read_write_login_time_stamp("write_to_registry", local_llogin_time_stamp)
                    m_cp_cloud_lock_registry_read_write_last_check_date_time("write_to_registry", local_llast_check_date_time)
                    m_cp_cloud_lock_registry_read_write_products("write_to_registry", key_dt_ok_to_run, key_st_ok_to_run, key_3d_ok_to_run, key_de_ok_to_run, key_rc_ok_to_run)
                End If

                ' On failure the messages point to network or browser settings, because the only
                ' evidence the client has is that the lock file did not change. m_prompt does not
                ' display anything, so the success texts are not shown.
                If local_status = "activate_failed" Then
                    m_error_msg(3214, "Lock activation failed" & G_NEWLINEFEED & G_NEWLINEFEED & "No Internet or your Web Browser settings are incorrect")
                ElseIf local_status = "return_failed" Then
                    m_error_msg(3215, "Cloud Lock return failed" & G_NEWLINEFEED & G_NEWLINEFEED & "No Internet or your Web Browser settings are incorrect")
                ElseIf local_status = "activate_success" Then
                    m_prompt("AlriFen " & local_llock_type & " Lock " & local_llock_number & " successfully activated")
                ElseIf local_status = "return_success" Then
                    m_prompt("AlriFen " & local_llock_type & " Lock " & local_llock_number & " successfully returned")
                End If
            End If

        End If

        ' Set product dialog for start licenses only
        '----------------------------------------------
        If local_llock_number = "" Or local_llock_number = "?" And ltyp = "mserial" Then
            m_set_tile("login_email", m_nilto_questionmark(local_llogin_email))
            m_set_tile("lock_type", local_llock_type)
            m_set_tile("lock_number", m_nilto_questionmark(local_llock_number))
            m_set_tile("expiry_date", "")
            m_set_tile("mes_expiry_date", "")
            m_set_tile("dt_editbox", "")
            m_set_tile("st_editbox", "")
            m_set_tile("l3d_editbox", "")
            m_set_tile("de_editbox", "")
            m_set_tile("rc_editbox", "")

        ElseIf local_status = "cloud_key_not_found" And ltyp = "mserial" Then
            local_llicense_type = "Not purchased Or No Internet"
            m_set_tile("login_email", local_llogin_email)
            m_set_tile("lock_type", local_llock_type)
            m_set_tile("lock_number", local_llock_number)
            m_set_tile("expiry_date", local_expiry_date)
            m_set_tile("mes_expiry_date", local_mes_expiry_date)
            m_set_tile("dt_editbox", local_llicense_type)
            m_set_tile("st_editbox", local_llicense_type)
            m_set_tile("l3d_editbox", local_llicense_type)
            m_set_tile("de_editbox", local_llicense_type)
            m_set_tile("rc_editbox", local_llicense_type)

        ElseIf ltyp = "mserial" Then
            m_set_tile("login_email", local_llogin_email)
            m_set_tile("lock_number", local_llock_number)
            m_set_tile("expiry_date", m_cp_date_add_expired_suffix(local_expiry_date))
            m_set_tile("mes_expiry_date", "Highest Upgrade Permitted Is " & m_cp_date_add_expired_suffix(local_mes_expiry_date))
            m_set_tile("dt_editbox", key_dt_ok_to_run)
            m_set_tile("st_editbox", key_st_ok_to_run)
            m_set_tile("l3d_editbox", key_3d_ok_to_run)
            m_set_tile("de_editbox", key_de_ok_to_run)
            m_set_tile("rc_editbox", key_rc_ok_to_run)

        End If

        ' local_license_status holds the value from the last loop pass, the "rc" product. This
        ' mode therefore reports that product's state.
        If ltyp = "check_product_is_ok_to_run" Then

            If local_license_status = "Activated On this computer" Then
                local_status = "product_is_activated_on_this_computer"
            Else
                local_status = "product_not_activated_or_expired"
            End If
        End If

        ' Percolate down the odd licenses
        '----------------------------------
        If local_status = "activate_failed" Then
            local_status = "fail"
        ElseIf local_status = "return_failed" Then
            local_status = "fail"

        ElseIf local_status = "cloud_key_not_found" Then
            local_status = "fail"
        ElseIf local_status = "license_expired" Then
            local_status = "fail"
        ElseIf local_status = "lock_number_in_registry_is_invalid" Then
            local_status = "fail"
        ElseIf local_status = "lock_number_in_registry_is_nil" Then
            local_status = "fail"
        ElseIf local_status = "mes_expired" Then
            local_status = "fail"
        ElseIf local_status = "no_cloud_key_lock_found" Then
            local_status = "fail"
        ElseIf local_status = "no_valid_license" Then
            local_status = "fail"
        ElseIf local_status = "product_not_activated_or_expired" Then
            local_status = "fail"
        Else
            local_status = local_status
        End If

        ' End the lm_serial program if we have just activated or returned a product
        '------------------------------------------------------------------------
        If m_member(ltyp, {"activate_license", "return_license"}) Then
            End
        End If
        Return local_status
    End Function

    ''' <summary>
    ''' "Full Copy" never expires and "Archive" is always expired. Any other text is converted to a
    ''' yyyyMMdd integer and compared with today's date. Expiry on the current day still counts as
    ''' valid, because only a strictly smaller value is expired.
    ''' </summary>
    Public Function m_cp_cloud_license_date_ok_to_run(lexpiry_date As String) As String
        '****************************************************************************************************************
        '*    Purpose: Checks whether the license expiry date has passed
        '****************************************************************************************************************
        Dim retval As String
        Dim local_expiry_date As String = lexpiry_date

        Select Case local_expiry_date
            Case "Full Copy"
                retval = "license_date_ok_to_run"
            Case "Archive"
                retval = "license_expired"
            Case Else
                Dim local_date As String
                ' m_getvar("CDate") returns an 8-digit date, a dot, then HHmm and zeros. CInt
                ' reads the part after the dot as a fraction below one, which can be at most
                ' .2359, so it always rounds down to the 8-digit date itself.
                local_date = m_getvar("CDate")

                If CInt(m_date_format(lexpiry_date, "julian")) < CInt(local_date) Then
                    retval = "license_expired"
                Else
                    retval = "license_date_ok_to_run"
                End If
        End Select
        Return retval

    End Function

    ''' <summary>
    ''' "Archive" is always MES-expired. Otherwise there are two checks in order: a computer clock
    ''' set earlier than the build date shows a message and counts as expired; then an MES expiry
    ''' earlier than the build date counts as expired. A build newer than the MES coverage therefore
    ''' cannot run, whatever today's date is.
    ''' </summary>
    Public Function m_cp_cloud_build_date_ok_to_run(lmes_expiry_date As String) As String
        '****************************************************************************************************************
        '*    Purpose: Checks the computer's date against the build date to prevent abuse, and then checks whether
        '*    the build date is within the MES (Support and Upgrade) expiry date.
        '***********************************************************************************************************
        Dim retval As String
        Dim local_mes_expiry_date As String = lmes_expiry_date

        Select Case local_mes_expiry_date
            Case "Archive"
                retval = "mes_expired"
            Case Else

                ' Compile the computer date to Julian format
                '---------------------------------------------

                Dim local_cdate As String = m_getvar("CDate")

                ' Calculate Build Date and compare
                '-------------------------------------------------

                Dim local_build_date As String = m_get_build_date()

                ' Convert Build Date to julian for later comparisons
                '----------------------------------------------------
                ' Prevent hacking by changing computer clock
                '------------------------------------------

                Dim local_build_date_julian As String = m_date_format(local_build_date, "julian")
                Dim local_mes_expiry_date_julian As String = m_date_format(lmes_expiry_date, "julian")

                ' All three values are compared as yyyyMMdd integers, so date order matches
                ' numeric order. An unreadable build date or MES date becomes the fallback date
                ' through m_date_format.
                If CInt(local_cdate) < CInt(local_build_date_julian) Then
                    MsgBox("VB Error 3930 Computer Date Is Invalid")
                    retval = "mes_expired"

                ElseIf CInt(local_mes_expiry_date_julian) < CInt(local_build_date_julian) Then
                    retval = "mes_expired"

                Else
                    retval = "build_date_ok_to_run"

                End If
        End Select
        Return retval

    End Function

    ''' <summary>
    ''' Fills every G_*_IN_REGISTRY field from its own read routine and always returns "ok". It must
    ''' run before the key/lock reads in the status routine, which depends on these fields.
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_read_all(ltyp As String) As String
        '**************************************************************************************************
        '*   Purpose: Reads the Cloud Parameters from the registry into the global variables
        '
        '*   Called By:  m_cp_cloud_key_status
        '**************************************************************************************************

        ' These are global variables and are initialised at top of script

        G_LOCK_TYPE_IN_REGISTRY = m_cp_cloud_lock_registry_read_write_lock_type("read_from_registry", "")
        G_LOCK_NUMBER_IN_REGISTRY = m_cp_cloud_lock_registry_read_write_lock_number("read_from_registry", "")

        G_LOGIN_NAME_IN_REGISTRY = m_cp_cloud_lock_registry_read_write_login_name("read_from_registry", "")
        G_LOGIN_EMAIL_IN_REGISTRY = m_cp_cloud_lock_registry_read_write_login_email("read_from_registry", "")
        G_LOGIN_STATUS_IN_REGISTRY = m_cp_cloud_lock_registry_read_write_login_status("read_from_registry", "")

        G_EXPIRY_DATE_IN_REGISTRY = m_cp_cloud_lock_registry_read_write_expiry_date("read_from_registry", "")
        G_MES_EXPIRY_DATE_IN_REGISTRY = m_cp_cloud_lock_registry_read_write_mes_expiry_date("read_from_registry", "")
        G_CHECK_FREQUENCY_IN_REGISTRY = m_cp_cloud_lock_registry_read_write_check_frequency("read_from_registry", "")

        G_LOGIN_TIME_STAMP_IN_REGISTRY = m_cp_cloud_lock_registry_read_write_login_time_stamp("read_from_registry", "")
        G_LAST_CHECK_DATE_TIME_IN_REGISTRY = m_cp_cloud_lock_registry_read_write_last_check_date_time("read_from_registry", "")

        ' Reading the CAD release may run file-system detection and write the result to the
        ' registry the first time.
        G_CAD_RELEASE_IN_REGISTRY = m_cp_cloud_lock_registry_read_write_cad_release("read_from_registry", "")

        ' In read mode, the five string arguments are not used by the products routine; it fills
        ' the G_*_TOTAL_IN_REGISTRY fields directly.
        m_cp_cloud_lock_registry_read_write_products("read_from_registry", "dt", "st", "3D", "de", "rc")

        Return "ok"

    End Function

    ''' <summary>
    ''' Writes the expired/returned state to the registry: status Returned, both expiry codes set to
    ''' Archive, check frequency EveryUse, a fresh time stamp and all product slots "0". The lock
    ''' number, email and lock type are left as they are, so the same lock can be shown and
    ''' reactivated later.
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_write_reset() As String
        '****************************************************************************************************************
        '*   Purpose: Writes the default values of a RESET licensed lock to the registry using Launcher variables initialised
        '******************************************************************************************************************
        Dim lregistry_value As String
        Dim lexpiry_date As String
        Dim lmes_expiry_date As String
        Dim lcheck_frequency As String
        Dim llogin_time_stamp As String
        Dim llast_check_date_time As String
        Dim ldt_total As String
        Dim lst_total As String
        Dim l3d_total As String
        Dim lde_total As String
        Dim lrc_total As String


        lregistry_value = "Returned"
        lexpiry_date = "Archive"
        lmes_expiry_date = "Archive"
        lcheck_frequency = "EveryUse"
        ' The time stamp is renewed, so the reset looks like a fresh change by this computer when
        ' it is later compared with the lock file.
        llogin_time_stamp = m_date_time_now_julian()
        llast_check_date_time = llogin_time_stamp
        ldt_total = "0"
        lst_total = "0"
        l3d_total = "0"
        lde_total = "0"
        lrc_total = "0"

        m_cp_cloud_lock_registry_read_write_login_status("write_to_registry", lregistry_value)
        m_cp_cloud_lock_registry_read_write_expiry_date("write_to_registry", lexpiry_date)
        m_cp_cloud_lock_registry_read_write_mes_expiry_date("write_to_registry", lmes_expiry_date)
        m_cp_cloud_lock_registry_read_write_check_frequency("write_to_registry", lcheck_frequency)
        m_cp_cloud_lock_registry_read_write_login_time_stamp("write_to_registry", llogin_time_stamp)
        m_cp_cloud_lock_registry_read_write_last_check_date_time("write_to_registry", llast_check_date_time)
        m_cp_cloud_lock_registry_read_write_products("write_to_registry", ldt_total, lst_total, l3d_total, lde_total, lrc_total)
        Return "ok"
    End Function

    ''' <summary>
    ''' The email is stored as plain text. A stored "?" reads back as "", so the NEW fallback and
    ''' the blank-value checks treat it as missing.
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_read_write_login_email(ltyp As String, llogin_email As String) As String
        '**********************************************************************************************
        ' *   Purpose: Reads / writes the Login Email to the registry
        '**********************************************************************************************

        Dim registry_key As String = "LoginEmail"

        If ltyp = "write_to_registry" Then
            m_vl_registry_write(G_REGISTRY_PATH, registry_key, llogin_email)
        Else
            llogin_email = m_vl_registry_read(G_REGISTRY_PATH, registry_key)
            If llogin_email = "?" Then
                llogin_email = ""
            End If
        End If

        Return llogin_email

    End Function

    Public Function m_cp_cloud_lock_registry_read_write_lock_type(ltyp As String, llock_type As String) As String
        '************************************************************
        '*   Purpose:  Reads / writes the type of lock a user has to the registery
        '***********************************************************************************************
        Dim registry_key As String = "LockType"

        If ltyp = "write_to_registry" Then
            m_vl_registry_write(G_REGISTRY_PATH, registry_key, llock_type)

        Else
            llock_type = m_vl_registry_read(G_REGISTRY_PATH, registry_key)

            If llock_type = "" Then
                llock_type = "Cloud"
            Else
                llock_type = "Cloud"
            End If
        End If
        Return llock_type

    End Function

    ''' <summary>
    ''' The lock number is stored as plain text. A stored "?" reads back as "", which the status
    ''' routine reports as a missing lock number.
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_read_write_lock_number(ltyp As String, llock_number As String) As String
        '*****************************************************************
        ' *   Purpose: Reads / writes the Cloud Lock Number to the registry
        '--------------------------------------------------------------------------------------------------------
        Dim registry_key As String = "CloudLockNumber"

        If ltyp = "write_to_registry" Then
            m_vl_registry_write(G_REGISTRY_PATH, registry_key, llock_number)
        Else
            llock_number = m_vl_registry_read(G_REGISTRY_PATH, registry_key)
            If llock_number = "?" Then
                llock_number = ""
            End If
        End If
        Return llock_number

    End Function

    ''' <summary>
    ''' The expiry date is stored as "{XA", then an 8-digit yyyyMMdd, then a fixed suffix that
    ''' contains a dot, then "}". The read takes the 8 characters at position 4, right after "{XA".
    ''' "Full Copy" and "Archive" are written as fixed 8-digit values, and only the "Full Copy"
    ''' value is mapped back to its name on read.
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_read_write_expiry_date(ltyp As String, lexpiry_date As String) As String
        '*******************************************************************************************************************
        '*  Purpose: Reads / writes the license expiry date as a Cloud Key Code value in the registry
        '*  Called by:  m_cp_cloud_lock_registry_write_reset, m_cp_cloud_key_status, m_cp_cloud_lock_registry_read_all
        '********************************************************************************************************************
        Dim registry_key As String = "SubProductVersion7"
        Dim lcloud_jdate As String
        Dim lcloud_key_code As String

        If ltyp = "write_to_registry" Then

            Select Case lexpiry_date
                Case "Full Copy"
                    lcloud_jdate = "20500101"
                Case "Archive"
                    lcloud_jdate = "20000101"
                Case Else
                    ' Julian date converted to yyyymmdd
                    lcloud_jdate = m_date_format(lexpiry_date, "julian")
            End Select

            lcloud_key_code = "{" & "XA" & lcloud_jdate & ".8345-AX22-UF21-04837L25440" & "}"

            m_vl_registry_write(G_REGISTRY_PATH, registry_key, lcloud_key_code)

        Else

            lcloud_key_code = m_vl_registry_read(G_REGISTRY_PATH, registry_key)

            ' If code is not set yet then
            '---------------------------------
            If lcloud_key_code = "" Then
                lexpiry_date = G_DATE_JAN_2000
            Else
                lexpiry_date = "NOT_SET_YET"
                If Mid(lcloud_key_code, 4, 8) = "20500101" Then
                    lexpiry_date = "Full Copy"
                End If

                If lexpiry_date = "NOT_SET_YET" Then

                    ' A code without a dot is not treated as written by this routine, and it falls
                    ' back to the default date. For a dotted code, the 8 digits are prefixed with
                    ' "julian" so m_date_format parses them as yyyyMMdd.
                    If lcloud_key_code Like "*.*" Then
                        lexpiry_date = m_date_format("julian" & Mid(lcloud_key_code, 4, 8), "MMMM d, yyyy")
                    Else
                        lexpiry_date = G_DATE_JAN_2000
                    End If
                End If
            End If
        End If

        Return lexpiry_date

    End Function

    ''' <summary>
    ''' The MES expiry uses the same layout as the license expiry but with "{MA". There is no "Full
    ''' Copy" case, so that text would go through m_date_format, fail IsDate and be stored as the
    ''' fallback date.
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_read_write_mes_expiry_date(ltyp As String, lmes_expiry_date As String) As String
        '***************************************************************************************************
        '*   Purpose:  Writes the Maintenance and Upgrade Expiry Date to the Registry
        '**************************************************************************************************
        Dim registry_key As String = "SubProductVersion8"
        Dim lcloud_jdate As String
        Dim lcloud_key_code As String

        If ltyp = "write_to_registry" Then

            Select Case lmes_expiry_date
                Case "Archive"
                    lcloud_jdate = "20000101"
                Case Else
                    ' Julian date converted to yyyymmdd
                    lcloud_jdate = m_date_format(lmes_expiry_date, "julian")
            End Select

            lcloud_key_code = "{" & "MA" & lcloud_jdate & ".9403-HD34-UF21-92756L83924" & "}"
            m_vl_registry_write(G_REGISTRY_PATH, registry_key, lcloud_key_code)

        Else
            lcloud_key_code = m_vl_registry_read(G_REGISTRY_PATH, registry_key)

            ' If code is not set yet then
            If lcloud_key_code = "" Then
                lmes_expiry_date = G_DATE_JAN_2000
            ElseIf lcloud_key_code Like "*.*" Then
                lmes_expiry_date = m_date_format("julian" & Mid(lcloud_key_code, 4, 8), "MMMM d, yyyy")
            Else
                lmes_expiry_date = G_DATE_JAN_2000
            End If
        End If
        Return lmes_expiry_date
    End Function

    ''' <summary>
    ''' The time stamp is stored as "{TA", the 17-character stamp, a fixed suffix and "}". Reading
    ''' takes 17 characters from position 4, which is exactly the stamp. An empty stamp skips the
    ''' write and keeps the previous value.
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_read_write_login_time_stamp(ltyp As String, llogin_time_stamp As String) As String
        '*******************************************************************************************************************
        '*  Purpose:  Writes the Login Time Stamp to the registry
        '********************************************************************************************************************
        Dim registry_key As String = "SubProductVersion3"
        Dim lcloud_key_code As String
        Dim lcloud_jdate_time As String

        If ltyp = "write_to_registry" Then

            If llogin_time_stamp <> "" Then
                lcloud_key_code = "{" & "TA" & llogin_time_stamp & "-3424-HD34-UH23-92756L83924" & "}"
                m_vl_registry_write(G_REGISTRY_PATH, registry_key, lcloud_key_code)
            End If
        Else

            lcloud_key_code = m_vl_registry_read(G_REGISTRY_PATH, registry_key)
            If lcloud_key_code = "" Then
                ' An unset or dot-less code reads back as a fixed default stamp rather than "".
                ' This default can still equal a lock file's stamp in the comparisons.
                llogin_time_stamp = "20000101.00000000"
            ElseIf Not lcloud_key_code Like "*.*" Then
                llogin_time_stamp = "20000101.00000000"
            Else
                llogin_time_stamp = Mid(lcloud_key_code, 4, 17)
            End If
        End If
        Return llogin_time_stamp

    End Function

    ''' <summary>
    ''' The write stores "{LA", the value, a fixed suffix and "}". The read branch ignores what is
    ''' stored and returns "".
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_read_write_last_check_date_time(ltyp As String, llast_check_date_time As String)
        '*******************************************************************************************************************
        '*  Purpose:  Reads / writes the date and time of the last check
        '********************************************************************************************************************
        Dim registry_key As String = "SubProductVersion6"
        Dim lcloud_key_code As String

        If ltyp = "write_to_registry" Then
            lcloud_key_code = "{" & "LA" & llast_check_date_time & "-6321-UT29-YS32-93221L44321" & "}"
            m_vl_registry_write(G_REGISTRY_PATH, registry_key, lcloud_key_code)
        Else
            ' We always over-ride the data read and initialise to blank as we never use it.
            '-------------------------------------------------------------------------------
            llast_check_date_time = ""
        End If

        Return llast_check_date_time

    End Function

    ''' <summary>
    ''' The write ignores the llogin_name argument and stores the current OS user from
    ''' m_getvar("LOGINNAME"). It returns what was stored, so callers get the real name back.
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_read_write_login_name(ltyp As String, llogin_name As String)
        '*******************************************************************************************************************
        '*  Purpose: Reads / writes the Login Name to the registry
        '********************************************************************************************************************
        Dim registry_key As String = "LoginName"

        If ltyp = "write_to_registry" Then
            llogin_name = m_getvar("LOGINNAME")
            m_vl_registry_write(G_REGISTRY_PATH, registry_key, llogin_name)
        Else
            llogin_name = m_vl_registry_read(G_REGISTRY_PATH, registry_key)
        End If

        Return llogin_name

    End Function

    ''' <summary>
    ''' The products code is "{PQ-", then each product's single character separated by fixed
    ''' 5-letter spacers, then "}". The characters land at positions 5, 11, 17, 23 and 29, six
    ''' apart, and the read takes one character at each of these positions. Each value must be
    ''' exactly one character; a longer value would shift every later slot.
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_read_write_products(ltyp As String, ldt_total As String, lst_total As String, l3d_total As String, lde_total As String, lrc_total As String)
        '*******************************************************************************************************************
        '*  Purpose:  Handles registry actions for all of the product names for ldt, lst, l3d, lde, lrc variables
        '********************************************************************************************************************
        Dim registry_key As String = "SubProductVersion4"
        Dim lcloud_key_code As String

        If ltyp = "write_to_registry" Then
            lcloud_key_code = "{" & "PQ-" & ldt_total & "FJSQ-" & lst_total & "GLHA-" & l3d_total _
                & "TSIF-" & lde_total & "TWPS-" & lrc_total & "HWXT" & "}"

            m_vl_registry_write(G_REGISTRY_PATH, registry_key, lcloud_key_code)
        Else

            lcloud_key_code = m_vl_registry_read(G_REGISTRY_PATH, registry_key)
            If lcloud_key_code = "" Then
                ' A missing code is treated as all slots "0", so an unset registry reads as
                ' "nothing purchased".
                lcloud_key_code = "{" & "PQ-0FJSQ-0GLHA-0TSIF-0TWPS-0HWXT" & "}"
            End If
            ' Val turns the character into a Double, which becomes a string when assigned. A
            ' non-digit character gives "0".
            G_DT_TOTAL_IN_REGISTRY = Val(Mid(lcloud_key_code, 5, 1))
            G_ST_TOTAL_IN_REGISTRY = Val(Mid(lcloud_key_code, 11, 1))
            G_3D_TOTAL_IN_REGISTRY = Val(Mid(lcloud_key_code, 17, 1))
            G_DE_TOTAL_IN_REGISTRY = Val(Mid(lcloud_key_code, 23, 1))
            G_RC_TOTAL_IN_REGISTRY = Val(Mid(lcloud_key_code, 29, 1))

        End If

        ' The return value is the registry total for the first product only. In write mode it is
        ' whatever that field held before the call.
        Return G_DT_TOTAL_IN_REGISTRY

    End Function

    ''' <summary>
    ''' The CAD release is read from the registry. When it is empty, fixed install paths are probed
    ''' in order, newest year first within each program family, and the first file found wins. Each
    ''' result is a one-letter prefix plus the year from the path, for example the path with "2025"
    ''' gives a code ending in "2025". The result is stored, so detection runs only once; "UNKNOWN"
    ''' is stored too, so later installs are not detected until the registry value is cleared.
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_read_write_cad_release(ltyp As String, lcad_release As String)
        '*******************************************************************************************************************
        '*  Purpose: Reads / writes the CAD release; detects the installed CAD release if it is not set yet
        '********************************************************************************************************************

        Dim registry_key As String = "CADRelease"

        If ltyp = "write_to_registry" Then
            m_vl_registry_write(G_REGISTRY_PATH, registry_key, lcad_release)
        Else

            lcad_release = m_vl_registry_read(G_REGISTRY_PATH, registry_key)

            If lcad_release = "" Then
                If m_findfile("C:\Program Files\Autodesk\AutoCAD LT 2027\acadlt.exe") <> "" Then
                    lcad_release = "L2027"
                ElseIf m_findfile("C:\Program Files\Autodesk\AutoCAD LT 2026\acadlt.exe") <> "" Then
                    lcad_release = "L2026"
                ElseIf m_findfile("C:\Program Files\Autodesk\AutoCAD LT 2025\acadlt.exe") <> "" Then
                    lcad_release = "L2025"
                ElseIf m_findfile("C:\Program Files\Autodesk\AutoCAD LT 2024\acadlt.exe") <> "" Then
                    lcad_release = "L2024"
                ElseIf m_findfile("C:\Program Files\Gstarsoft\GstarCAD2027\gcad.exe") <> "" Then
                    lcad_release = "G2027"
                ElseIf m_findfile("C:\Program Files\Gstarsoft\GstarCAD2026\gcad.exe") <> "" Then
                    lcad_release = "G2026"
                ElseIf m_findfile("C:\Program Files\Gstarsoft\GstarCAD2025\gcad.exe") <> "" Then
                    lcad_release = "G2025"
                ElseIf m_findfile("C:\Program Files\Gstarsoft\GstarCAD2024\gcad.exe") <> "" Then
                    lcad_release = "G2024"
                ElseIf m_findfile("C:\Program Files\Gstarsoft\GstarCAD2023\gcad.exe") <> "" Then
                    lcad_release = "G2023"
                ElseIf m_findfile("C:\Program Files\Gstarsoft\GstarCAD2022\gcad.exe") <> "" Then
                    lcad_release = "G2022"
                ElseIf m_findfile("C:\Program Files\Gstarsoft\GstarCAD2021\gcad.exe") <> "" Then
                    lcad_release = "G2021"
                ElseIf m_findfile("C:\Program Files\Gstarsoft\GstarCAD2020\gcad.exe") <> "" Then
                    lcad_release = "G2020"
                ElseIf m_findfile("C:\Program Files\Autodesk\AutoCAD 2027\acad.exe") <> "" Then
                    lcad_release = "A2027"
                ElseIf m_findfile("C:\Program Files\Autodesk\AutoCAD 2026\acad.exe") <> "" Then
                    lcad_release = "A2026"
                ElseIf m_findfile("C:\Program Files\Autodesk\AutoCAD 2025\acad.exe") <> "" Then
                    lcad_release = "A2025"
                ElseIf m_findfile("C:\Program Files\Autodesk\AutoCAD 2024\acad.exe") <> "" Then
                    lcad_release = "A2024"
                ElseIf m_findfile("C:\Program Files\Autodesk\AutoCAD 2023\acad.exe") <> "" Then
                    lcad_release = "A2023"
                ElseIf m_findfile("C:\Program Files\Autodesk\AutoCAD 2022\acad.exe") <> "" Then
                    lcad_release = "A2022"
                ElseIf m_findfile("C:\Program Files\Autodesk\AutoCAD 2021\acad.exe") <> "" Then
                    lcad_release = "A2021"
                ElseIf m_findfile("C:\Program Files\Autodesk\AutoCAD 2020\acad.exe") <> "" Then
                    lcad_release = "A2020"
                ElseIf m_findfile("C:\Program Files\Bricsys\BricsCAD V27 en_US\bricscad.exe") <> "" Then
                    lcad_release = "B2027"
                ElseIf m_findfile("C:\Program Files\Bricsys\BricsCAD V26 en_US\bricscad.exe") <> "" Then
                    lcad_release = "B2026"
                ElseIf m_findfile("C:\Program Files\Bricsys\BricsCAD V25 en_US\bricscad.exe") <> "" Then
                    lcad_release = "B2025"
                ElseIf m_findfile("C:\Program Files\Bricsys\BricsCAD V24 en_US\bricscad.exe") <> "" Then
                    lcad_release = "B2024"
                ElseIf m_findfile("C:\Program Files\Bricsys\BricsCAD V23 en_US\bricscad.exe") <> "" Then
                    lcad_release = "B2023"
                ElseIf m_findfile("C:\Program Files\Bricsys\BricsCAD V22 en_US\bricscad.exe") <> "" Then
                    lcad_release = "B2022"
                ElseIf m_findfile("C:\Program Files\Bricsys\BricsCAD V21 en_US\bricscad.exe") <> "" Then
                    lcad_release = "B2021"
                ElseIf m_findfile("C:\Program Files\Bricsys\BricsCAD V20 en_US\bricscad.exe") <> "" Then
                    lcad_release = "B2020"
                ElseIf m_findfile("C:\Program Files\ZWSOFT\ZWCAD 2027\ZWCAD.exe") <> "" Then
                    lcad_release = "Z2027"
                ElseIf m_findfile("C:\Program Files\ZWSOFT\ZWCAD 2026\ZWCAD.exe") <> "" Then
                    lcad_release = "Z2026"
                ElseIf m_findfile("C:\Program Files\ZWSOFT\ZWCAD 2025\ZWCAD.exe") <> "" Then
                    lcad_release = "Z2025"
                ElseIf m_findfile("C:\Program Files\ZWSOFT\ZWCAD 2024\ZWCAD.exe") <> "" Then
                    lcad_release = "Z2024"
                ElseIf m_findfile("C:\Program Files\ZWSOFT\ZWCAD 2023\ZWCAD.exe") <> "" Then
                    lcad_release = "Z2023"
                ElseIf m_findfile("C:\Program Files\ZWSOFT\ZWCAD 2022\ZWCAD.exe") <> "" Then
                    lcad_release = "Z2022"
                ElseIf m_findfile("C:\Program Files\ZWSOFT\ZWCAD 2021\ZWCAD.exe") <> "" Then
                    lcad_release = "Z2021"
                ElseIf m_findfile("C:\Program Files\ZWSOFT\ZWCAD 2020\ZWCAD.exe") <> "" Then
                    lcad_release = "Z2020"
                ElseIf m_findfile("C:\Program Files\AlriFen 2011\MCAD.exe") <> "" Then
                    lcad_release = "M2011"
                Else
                    lcad_release = "UNKNOWN"
                End If
                ' This calls the same routine in write mode, which just stores the value and does
                ' no further detection.
                m_cp_cloud_lock_registry_read_write_cad_release("write_to_registry", lcad_release)
            End If

        End If
        Return lcad_release

    End Function

    ''' <summary>
    ''' CloudTimeout is the number of seconds to wait after starting the server script. An empty
    ''' value is replaced with "3" and written back, so the setting appears in the registry after
    ''' the first read and can be raised there.
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_read_write_timeout(ltyp As String, lcloud_timeout As String) As String
        '*******************************************************************************************************************
        '*  Purpose:   reads and writes the Cloud Timeout to the registry
        '********************************************************************************************************************
        Dim registry_key As String = "CloudTimeout"

        If ltyp = "write_to_registry" Then
            m_vl_registry_write(G_REGISTRY_PATH, registry_key, lcloud_timeout)
        Else

            lcloud_timeout = m_vl_registry_read(G_REGISTRY_PATH, registry_key)

            If lcloud_timeout = "" Then
                lcloud_timeout = "3"
                m_vl_registry_write(G_REGISTRY_PATH, registry_key, lcloud_timeout)

            End If
        End If
        Return lcloud_timeout

    End Function

    ''' <summary>
    ''' The check frequency is stored as "{FA", then a code digit 1 to 4, then a fixed suffix. The
    ''' read takes the digit at position 4. Both directions map any unknown name or digit to
    ''' EveryMonth, and an unset value reads as "0", which also becomes EveryMonth.
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_read_write_check_frequency(ltyp As String, lcheck_frequency As String)
        '*******************************************************************************************************************
        '*  Purpose:   reads and writes the Check Frequency to the registry
        '********************************************************************************************************************
        Dim registry_key As String = "SubProductVersion5"
        Dim lcloud_key_code As String
        Dim lcheck_frequency_code As String

        If ltyp = "write_to_registry" Then

            Select Case lcheck_frequency
                Case "EveryUse"
                    lcheck_frequency_code = "1"
                Case "EveryDay"
                    lcheck_frequency_code = "2"
                Case "EveryWeek"
                    lcheck_frequency_code = "3"
                Case "EveryMonth"
                    lcheck_frequency_code = "4"
                Case Else
                    lcheck_frequency_code = "4"
            End Select

            lcloud_key_code = "{" & "FA" & lcheck_frequency_code & "X2V0W0-4029-9VZ1-2HH1-930291520032" & "}"
            m_vl_registry_write(G_REGISTRY_PATH, registry_key, lcloud_key_code)

        Else

            lcloud_key_code = m_vl_registry_read(G_REGISTRY_PATH, registry_key)

            If lcloud_key_code = "" Then
                lcheck_frequency = "0"
            Else
                lcheck_frequency = Mid(lcloud_key_code, 4, 1)
            End If

            Select Case lcheck_frequency
                Case "1"
                    lcheck_frequency = "EveryUse"
                Case "2"
                    lcheck_frequency = "EveryDay"
                Case "3"
                    lcheck_frequency = "EveryWeek"
                Case "4"
                    lcheck_frequency = "EveryMonth"
                Case Else
                    lcheck_frequency = "EveryMonth"
            End Select
        End If

        Return lcheck_frequency

    End Function

    ''' <summary>
    ''' The login status is stored as "{S", then one letter, then a fixed suffix; the read takes the
    ''' letter at position 3. For example, "Returned" is written as "R" and read back as "Returned".
    ''' Anything other than R or A, including an unset value, reads as "Unknown", which is not
    ''' blank, so the blank-value checks in the status routine do not catch it.
    ''' </summary>
    Public Function m_cp_cloud_lock_registry_read_write_login_status(ltyp As String, llogin_status As String) As String
        '*******************************************************************************************************************
        '*  Purpose:  reads and writes the Login Status to the registry
        '********************************************************************************************************************
        Dim registry_key As String = "SubProductVersion9"
        Dim lcloud_key_code As String
        Dim lcloud_on_off_code As String = "U"


        If ltyp = "write_to_registry" Then

            Select Case llogin_status
                Case "Returned"
                    lcloud_on_off_code = "R"
                Case "Activated"
                    lcloud_on_off_code = "A"
                Case Else
                    lcloud_on_off_code = "U"
            End Select
            lcloud_key_code = "{" & "S" & lcloud_on_off_code & "23012012.2931-XC33-UF13-92341L930291" & "}"
            m_vl_registry_write(G_REGISTRY_PATH, registry_key, lcloud_key_code)

        Else

            lcloud_key_code = m_vl_registry_read(G_REGISTRY_PATH, registry_key)

            If lcloud_key_code = "" Then
                lcloud_on_off_code = "U"
            Else

                lcloud_on_off_code = Mid(lcloud_key_code, 3, 1)
            End If


            Select Case lcloud_on_off_code
                Case "R"
                    llogin_status = "Returned"
                Case "A"
                    llogin_status = "Activated"
                Case Else
                    llogin_status = "Unknown"
            End Select
        End If

        Return llogin_status

    End Function

    ''' <summary>
    ''' When any display-only box gets focus, focus is sent to the email box, so the user only types
    ''' into email and lock number.
    ''' </summary>
    Private Sub m_serial_dialog_actions_any_editbox() Handles dt_editbox.GotFocus, st_editbox.GotFocus, l3d_editbox.GotFocus, de_editbox.GotFocus, rc_editbox.GotFocus, lock_type.GotFocus, expiry_date.GotFocus, mes_expiry_date.GotFocus

        '-------------------------------------------------
        login_email.Focus()

    End Sub

    ''' <summary>
    ''' Validates and cleans the email box when it loses focus. It is also called directly before
    ''' activate/return. A valid address is written back to the box and to G_LOGIN_EMAIL_NEW; a
    ''' blank box stores "?". An invalid address shows an error and refocuses the box, leaving
    ''' G_LOGIN_EMAIL_NEW unchanged.
    ''' </summary>
    Private Sub m_serial_dialog_actions_login_email() Handles login_email.LostFocus
        '-----------------------------------------------------------
        Dim local_email_old, local_email_new As String
        Dim is_email_valid As String = "false"

        local_email_old = m_get_tile("login_email")

        is_email_valid = m_cp_is_email_valid(local_email_old)

        If is_email_valid = "false" Then
            m_error_msg(3205, "Require a valid User Login Email address")
            login_email.Focus()
            Exit Sub
        End If
        local_email_new = is_email_valid
        m_set_tile("login_email", local_email_new)
        G_LOGIN_EMAIL_NEW = local_email_new
    End Sub

    Public Function m_cp_email_remove_naughty(lemail As String) As String
        '************************************************************
        '*  Purpose:  Removes illegal characters, tabs and crlfs from the inputted email.
        '***************************************************************************
        Dim retval As String = lemail
        Dim illegal_characters() As Char = {" ", "?", "!", "#", "$", "%", "&", "'", "*", "/", "=", "\", "^", "`", "{", "|", "}", "~", "<", ">",
                                            ":", ";", "[", "]", "(", ")"}

        For Each char_itm As Char In illegal_characters
            retval = retval.Replace(char_itm, "")
        Next

        retval = Replace(retval, vbTab, "")
        retval = Replace(retval, vbCrLf, "")

        If lemail = "?" Then
            retval = "?"
        End If
        Return retval

    End Function

    Public Function m_cp_is_email_valid(lemail As String) As String
        '****************************************************************************************************
        '*  Purpose:   Checks if the string submitted has the correct formats of an email address.
        '*  Notes:  If it does, it returns the cleaned email address, otherwise it returns false
        '*  Called By: m_serial_dialog_actions_login_email
        'Calls: m_cp_email_remove_naughty
        '****************************************************************************************************
        Dim local_email As String

        local_email = m_cp_email_remove_naughty(lemail)

        ' The cleaned value is written to the box before validity is known, so the user sees the
        ' stripped characters even when the address is then rejected.
        If local_email <> lemail Then
            m_set_tile("login_email", local_email)
        End If

        Dim email_ok As Integer

        If local_email = "?" Then
            email_ok = 1
        ElseIf (InStr(1, local_email, ".", CompareMethod.Text) = 0) Then
            email_ok = 0
        ElseIf (m_count_character(local_email, "@") <> 1) Then
            email_ok = 0
        Else
            email_ok = 1
        End If

        Dim retval As String
        If local_email = "" Or local_email = "?" Then
            retval = "?"
        ElseIf email_ok = 1 Then
            retval = local_email
        Else
            retval = "false"
        End If
        Return retval

    End Function


    ''' <summary>
    ''' Runs when the lock number box loses focus, and is also called before activate/return. It
    ''' cleans and validates the entry. An invalid entry shows an error and restores the last
    ''' accepted number. An unchanged number is just written back. A changed number is refused while
    ''' any product box shows "Activated on this computer", and the registry number is restored.
    ''' Otherwise the new number is stored in G_LOCK_NUMBER_NEW.
    ''' </summary>
    Private Sub m_serial_dialog_actions_lock_number() Handles lock_number.LostFocus
        '******************************************************************************************************************************************
        'Purpose:  Reads the inputted lock number and in realtime gives the user an indication of whether they
        ' pasted in the lock number correctly or not.
        'Notes: Spaces, tabs and crlfs are stripped out by m_cp_is_lock_number_valid.
        ' The lock number cannot be changed while a product is still activated on this computer.
        '*******************************************************************************************************************************************

        ' (a) Input dialog items  and remove leading and trailing spaces
        '----------------------------------------------------------------

        Dim local_lock_type As String = "Cloud"
        Dim local_lock_number_old As String = m_get_tile("lock_number")
        Dim local_lock_number_new As String
        Dim false_activated_or_returned As String = "Activated on this computer"

        local_lock_number_new = m_cp_is_lock_number_valid(local_lock_type, local_lock_number_old)

        If local_lock_number_new = "false" Then
            m_error_msg(3201, "Invalid Cloud Lock Number format")
            local_lock_number_old = G_LOCK_NUMBER_NEW
            lock_number.Focus()
        Else
            local_lock_number_old = local_lock_number_new
        End If

        ' When the number is unchanged, the ownership check is skipped, so re-entering the current
        ' number is always allowed.
        If local_lock_number_old = G_LOCK_NUMBER_NEW Then
            m_set_tile("lock_number", local_lock_number_old)
            Exit Sub
        End If

        If local_lock_number_old = "?" And G_LOCK_NUMBER_NEW = "?" Then
            m_set_tile("lock_number", local_lock_number_old)
            Exit Sub

        End If
        m_set_tile("lock_number", local_lock_number_old)

        Dim local_dt_license_type As String = m_get_tile("dt_editbox")
        Dim local_st_license_type As String = m_get_tile("st_editbox")
        Dim local_3d_license_type As String = m_get_tile("l3d_editbox")
        Dim local_de_license_type As String = m_get_tile("de_editbox")
        Dim local_rc_license_type As String = m_get_tile("rc_editbox")

        ' These tests compare against the exact text the product loop writes for a lock held by
        ' this computer. A number in "1"/"0" form, or any other text, does not block the change.
        If local_dt_license_type = false_activated_or_returned Or
            local_st_license_type = false_activated_or_returned Or
            local_3d_license_type = false_activated_or_returned Or
            local_de_license_type = false_activated_or_returned Or
            local_rc_license_type = false_activated_or_returned Then

            m_error_msg(3207, "You must first 'Return' the Current Lock " & G_LOCK_NUMBER_IN_REGISTRY)
            m_set_tile("lock_number", G_LOCK_NUMBER_IN_REGISTRY)
            Exit Sub
        Else
            G_LOCK_NUMBER_NEW = local_lock_number_old
            m_set_tile("lock_number", local_lock_number_old)
        End If
    End Sub

    ''' <summary>
    ''' Uppercases the number and strips spaces, tabs and CRLF pairs. USB and Network numbers with a
    ''' dash in position 4 keep only the 8 characters after the dash. A Cloud number must be 24
    ''' characters with dashes at positions 5, 10, 15 and 20 and a "1" at position 13; for example,
    ''' five groups of four with a "1" as the third character of the middle group pass. A blank or
    ''' "?" number returns "?" whatever the other tests say, and an unknown lock type returns
    ''' "false".
    ''' </summary>
    Public Function m_cp_is_lock_number_valid(llock_type As String, llock_number As String) As String
        '*********************************************************************************************
        ' *    Purpose:  Checks if the string submitted is a valid lock number for the given lock type
        ' *    Called By: m_cp_cloud_key_status, m_serial_dialog_actions_lock_number
        ' *    Returns the cleaned lock number, "?" if it is blank, or "false" if it is invalid
        ' This requires that we strip out all spaces and crlf and tabs from lock
        ' numbers
        '*********************************************************************************************************************************************
        Dim local_lock_type As String = UCase(Replace(llock_type, " ", ""))
        Dim local_lock_number As String = UCase(llock_number)
        local_lock_number = Replace(local_lock_number, " ", "")
        local_lock_number = Replace(local_lock_number, vbTab, "")
        local_lock_number = Replace(local_lock_number, vbCrLf, "")

        If local_lock_type = "USB" And Mid(local_lock_number, 4, 1) = "-" Then
            local_lock_number = Mid(local_lock_number, 5, 8)
        End If

        If local_lock_type = "NETWORK" And Mid(local_lock_number, 4, 1) = "-" Then
            local_lock_number = Mid(local_lock_number, 5, 8)
        End If

        ' This is a true or false variable
        '-------------------------------------
        Dim local_ok As Integer
        If local_lock_type = "USB" Or local_lock_type = "NETWORK" Or local_lock_type = "CLOUD" Then
            local_ok = 1
        Else
            local_ok = 0
        End If

        If local_lock_type = "USB" And Len(local_lock_number) <> 8 Then
            local_ok = 0
        End If

        If local_lock_type = "NETWORK" And Len(local_lock_number) <> 8 Then
            local_ok = 0
        End If

        ' The Cloud checks each clear the flag independently, so any single failure is enough. The
        ' order of these tests does not change the result.
        If local_lock_type = "CLOUD" And Len(local_lock_number) <> 24 Then
            local_ok = 0
        End If

        If local_lock_type = "CLOUD" And Mid(local_lock_number, 13, 1) <> "1" Then
            local_ok = 0
        End If
        If local_lock_type = "CLOUD" And Mid(local_lock_number, 5, 1) <> "-" Then
            local_ok = 0
        End If
        If local_lock_type = "CLOUD" And Mid(local_lock_number, 10, 1) <> "-" Then
            local_ok = 0
        End If
        If local_lock_type = "CLOUD" And Mid(local_lock_number, 15, 1) <> "-" Then
            local_ok = 0
        End If
        If local_lock_type = "CLOUD" And Mid(local_lock_number, 20, 1) <> "-" Then
            local_ok = 0
        End If

        Dim retval As String
        If local_lock_number = "" Or local_lock_number = "?" Then
            retval = "?"
        ElseIf local_ok = 1 Then
            retval = local_lock_number
        Else
            retval = "false"
        End If
        Return retval

    End Function

    Public Function m_cp_cloud_is_key_read_needed(lproduct_int As Integer, lcheck As String, lobj_registry As String) As String
        '*****************************************************************************************************************
        '*  Purpose:  Checks when the last time a cloud key file was read and determines if it needs to be read again
        '*  Notes: The idea is to control the frequency you request a read of the Web
        '*****************************************************************************************************************

        Dim retval As String = "cloud_key_read_needed"

        Return retval

    End Function

    ''' <summary>
    ''' "Full Copy" and "Archive" are returned as they are. Any other date is reformatted as "MMMM
    ''' d, yyyy", and "(Expired)" is added when it is earlier than today. The yyyyMMdd strings are
    ''' the same length, so comparing them as strings gives date order. An earlier "(Expired)"
    ''' suffix is stripped by m_date_format, so calling this again does not add a second one.
    ''' </summary>
    Public Function m_cp_date_add_expired_suffix(ldate) As String
        '***************************************************************************
        '* Purpose: Takes a date and prints it to an English version adding an "(Expired)
        '* if it is before today's date.
        '***************************************************************************
        Dim retval As String
        If m_member(ldate, {"Full Copy", "Archive"}) Then
            retval = ldate
            Return retval
        End If
        Dim today_jdate As String = m_date_format("now", "julian")
        Dim expiry_jdate As String = m_date_format(ldate, "julian")
        Dim expiry_english_date = m_date_format("julian" & expiry_jdate, "MMMM d, yyyy")

        If expiry_jdate < today_jdate Then
            retval = expiry_english_date & " (Expired)"
        Else
            retval = expiry_english_date
        End If
        Return retval

    End Function

    ''' <summary>
    ''' Uses the Windows user name, or "Unnamed User" when it is empty. This is the same rule as
    ''' m_getvar("LOGINNAME"), so names written to the registry and names sent in the URL match.
    ''' </summary>
    Public Function m_cp_calc_login_name() As String
        '********************************************************************************************************************************
        '*  Purpose:  Returns the login user name or Unnamed User if it is not found
        '********************************************************************************************************************************
        Dim retval As String
        retval = System.Windows.Forms.SystemInformation.UserName

        If retval = "" Then
            retval = "Unnamed User"
        End If

        Return retval

    End Function

    ''' <summary>
    ''' A blank box is shown as "?" so there is always text to select. The validators in turn treat
    ''' "?" as empty.
    ''' </summary>
    Public Function m_nilto_questionmark(lstring As String) As String
        '*********************************************************************************************************************************
        'Purpose: Converts an empty string to a questionmark to Allow selecting a string even if there is no existing text in editbox,
        '********************************************************************************************
        If lstring = "" Then
            lstring = "?"
        End If
        Return lstring
    End Function

    ''' <summary>
    ''' Counts exact character matches one by one; for example, "a@b@c" with "@" gives 2. The email
    ''' check uses it to require exactly one "@".
    ''' </summary>
    Public Function m_count_character(lstring As String, lcharacter As Char) As Integer
        '***************************************************************************************************************************************************
        '*   Return the number of times a character appears in a string
        '*   For example if the string is 'Hello World' then, character = '-' would return 0
        '****************************************************************************************************************************************************
        Dim count As Integer
        count = 0

        For Each chr As Char In lstring
            If chr = lcharacter Then
                count = count + 1
            End If
        Next
        Return count
    End Function

    ''' <summary>
    ''' Checks file existence through the Scripting.FileSystemObject COM object, created by late
    ''' binding on each call. It returns the path itself, so callers test for "" and not for
    ''' True/False.
    ''' </summary>
    Public Function m_findfile(lfilnm As String) As String
        '****************************************************************************************************************
        '*  Purpose:  Returns the file name if the file exists, otherwise blank
        '****************************************************************************************************************

        Dim retval As String = ""

        Dim objFSO As Object
        objFSO = CreateObject("Scripting.FileSystemObject")

        If objFSO.FileExists(lfilnm) Then
            retval = lfilnm
        Else
            retval = ""
        End If
        Return retval

    End Function

    Public Function m_prompt(lprom As String) As String
        '****************************************************************************************************************
        '*  Purpose:  Returns the prompt text; the message is not displayed.
        '****************************************************************************************************************

        Return lprom
    End Function

    ''' <summary>
    ''' Shows a modal box with an OK button and a critical icon. The error number is prefixed with
    ''' "E" in the message text. The routine always returns "ok".
    ''' </summary>
    Public Function m_error_msg(lerrno As Integer, lprom As String) As String
        '****************************************************************************************************************
        '* Purpose:  Prompts the user a message with an Ok button and stops the program dead until the user clicks ok.
        '****************************************************************************************************************
        ' Prompt
        '-------------------

        Dim local_title As String = "AlriFen Error"
        Dim local_buttons As MsgBoxStyle = vbOKOnly + vbCritical
        MsgBox("Error E" & lerrno & " " & lprom, local_buttons, local_title)

        Return "ok"
    End Function

    ''' <summary>
    ''' Only spaces are encoded. Every other character goes into the URL unchanged, including ones
    ''' that have a meaning in a query string.
    ''' </summary>
    Public Function m_html_space(lstring As String) As String
        '****************************************************************************************************************
        '*  Purpose:   Replaces spaces with Html code %20 in preparation for substitution by a Cloud web script.
        '****************************************************************************************************************
        Return Replace(lstring, " ", "%20")
    End Function

    ''' <summary>
    ''' WebClient.DownloadString fetches the whole file as text. Any WebException, such as a missing
    ''' file, a server error or no connection, gives "" and therefore the "Error" state. Other
    ''' exception types are not caught here and go to the caller.
    ''' </summary>
    Public Function m_read_web_file(ltyp As String, lfilnm As String) As String
        '****************************************************************************************************************
        '*  Purpose:  Read an internet .com client side file and return either content or blank if file does not exist
        '****************************************************************************************************************
        Dim client As System.Net.WebClient = New System.Net.WebClient

        Try
            Return client.DownloadString(lfilnm)
        Catch ex As System.Net.WebException
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Reads the install folder from the registry. When the value is missing, it writes a fixed
    ''' default folder and the CurProd value, so a first run creates both entries.
    ''' </summary>
    Public Function m_registry_read_installfolder() As String
        '******************************************************************************************************
        '* Purpose- Reads the REG_SZ "InstallFolder" value from the registry.
        '* If it is not found, sets it to the default folder and also sets REG_SZ "CurProd" to "AlriFen".
        '******************************************************************************************************

        Dim registry_key, local_value As String
        registry_key = "InstallFolder"

        local_value = ""

        local_value = m_vl_registry_read(G_REGISTRY_PATH, registry_key)

        ' Set to default if not found
        '-------------------------------
        If local_value = "" Then
            local_value = "C:\Multi"
            m_vl_registry_write(G_REGISTRY_PATH, registry_key, local_value)
            ' Also initialise environment variable CURPROD
            m_vl_registry_write(G_REGISTRY_PATH, "CurProd", "AlriFen")
        End If
        Return local_value

    End Function

    ''' <summary>
    ''' The build date is the text from character 14 onward on the third line of readme.txt in the
    ''' install folder. If the file has fewer than three lines or does not exist, the default set at
    ''' the start of this routine is returned. File number 1 is opened and then closed again, so the
    ''' routine assumes no other file is using that number.
    ''' </summary>
    Public Function m_get_build_date() As String
        '* *************************************************************************************************
        '*Purpose: Reads the build date from the third line of readme.txt in the install folder.
        '* If the file does not exist, a message is shown and the default build date is returned.
        '***********************************************************************************************

        '- Dimension variables
        '-------------------------------------
        Dim lline As Integer = 1
        Dim license_manager_folder As String
        G_BUILD_DATE = "January 1, 2050"
        Dim lfile As String

        '- Find Paths
        '-------------------------------
        license_manager_folder = m_registry_read_installfolder()

        lfile = license_manager_folder & "\readme.txt"

        ' if readme.txt exists in the install folder then
        '-------------------------------------------------------------------------
        If m_findfile(lfile) <> "" Then

            FileOpen(1, lfile, OpenMode.Input, OpenAccess.Default)
            While Not EOF(1)
                Dim lstring As String
                lstring = LineInput(1)
                If lline = 3 Then
                    G_BUILD_DATE = Mid(lstring, 14)
                    Exit While

                End If
                lline = lline + 1
            End While

            FileClose(1)
        Else
            MsgBox("VB Error 73092 - Cannot determine current AlriFen build date")
        End If

        Return G_BUILD_DATE

    End Function


    ''' <summary>
    ''' "LOGINNAME" returns the Windows user name, or "Unnamed User" when it is empty. Any other
    ''' name, such as "CDate" or "CDATE", returns a 17-character stamp: yyyyMMdd, a dot, then HHmm
    ''' padded with zeros. The padded string is 8 + 1 + 4 + 6 = 19 characters, and Mid keeps the
    ''' first 17, so the stamp ends in four zeros.
    ''' </summary>
    Public Function m_getvar(lvar As String) As String
        '******************************************************************************************************
        '*  Purpose:   Returns the contents of system variables
        '******************************************************************************************************
        Dim retval As String
        Dim temp As String

        Select Case lvar
            Case "LOGINNAME"

                temp = System.Windows.Forms.SystemInformation.UserName


                If temp = "" Then
                    temp = "Unnamed User"
                End If

                retval = temp

            Case Else
                Dim jdate As String
                Dim fourtime As String
                jdate = m_date_format("now", "julian")
                Dim mydate As Date = Date.Now
                fourtime = mydate.ToString("HHmm")
                retval = Mid(jdate & "." & fourtime & "000000", 1, 17)

        End Select
        m_getvar = retval
    End Function

    ''' <summary>
    ''' This is the stamp stored as the login time stamp. Two calls in the same minute give equal
    ''' stamps, which the ownership comparisons treat as the same change.
    ''' </summary>
    Public Function m_date_time_now_julian() As String
        ' ************************************************************
        ' *  Purpose: Returns date and time in julian cdate format using local time
        ' ************************************************************

        Dim retval As String

        retval = m_getvar("CDATE")
        Return retval


    End Function


    ''' <summary>
    ''' Only the first three characters, uppercased, are matched, so "SEPTEMBER", "Sep", "9" and
    ''' "09" all give "September". Anything that matches nothing, including "12" and unrecognised
    ''' text, falls through to "December".
    ''' </summary>
    Public Function m_date_calc_month_long(lmonth As String) As String
        '****************************************************************************************************************
        ' Purpose:  Take a one or two digit month number or month short name and returns a month long name
        '****************************************************************************************************************

        lmonth = UCase(Mid(lmonth, 1, 3))
        If m_member(lmonth, {"1", "01", "JAN"}) Then
            lmonth = "January"
        ElseIf m_member(lmonth, {"2", "02", "FEB"}) Then
            lmonth = "February"
        ElseIf m_member(lmonth, {"3", "03", "MAR"}) Then
            lmonth = "March"
        ElseIf m_member(lmonth, {"4", "04", "APR"}) Then
            lmonth = "April"
        ElseIf m_member(lmonth, {"5", "05", "MAY"}) Then
            lmonth = "May"
        ElseIf m_member(lmonth, {"6", "06", "JUN"}) Then
            lmonth = "June"
        ElseIf m_member(lmonth, {"7", "07", "JUL"}) Then
            lmonth = "July"
        ElseIf m_member(lmonth, {"8", "08", "AUG"}) Then
            lmonth = "August"
        ElseIf m_member(lmonth, {"9", "09", "SEP"}) Then
            lmonth = "September"
        ElseIf m_member(lmonth, {"10", "OCT"}) Then
            lmonth = "October"
        ElseIf m_member(lmonth, {"11", "NOV"}) Then
            lmonth = "November"
        Else
            lmonth = "December"
        End If

        Return lmonth

    End Function

    ''' <summary>
    ''' Turns spaces into commas, collapses doubled commas in one pass, and takes the second token,
    ''' then pads single digits; for example, "October 5" becomes "October,5", then "5", then "05".
    ''' The token must be numeric, because CInt runs on it.
    ''' </summary>
    Public Function m_date_calc_day_short(ldate As String) As String
        '****************************************************************************************************************
        '* Purpose:   Strips out the day number from dates like 'October 31' and returns '31'
        '****************************************************************************************************************

        ' Take the second token, so that "October 31" = "31"
        ' '----------------------------------------------------------------------
        ldate = Replace(ldate, " ", ",")
        ldate = Replace(ldate, ",,", ",") 'Some people type two spaces instead of one

        Dim local_string As String = Split(ldate, ",")(1)

        ' If the date returned is only one digit then return a string as 01, 02, 01,06
        '-----------------------------------------------------------------------------
        If CInt(local_string) < 10 Then
            local_string = "0" & local_string
        End If

        Return local_string

    End Function

    ''' <summary>
    ''' Accepts "now", "julian" followed by yyyyMMdd, or any date text, optionally ending in one of
    ''' the expired suffixes. Anything that fails IsDate becomes the fallback date. The format
    ''' "julian" returns yyyyMMdd, and any other format string goes to Format. The julian input is
    ''' first rebuilt as "Month d, yyyy" text, so it is parsed by the same culture-dependent
    ''' IsDate/CDate as other input.
    ''' </summary>
    Public Function m_date_format(ldate As String, lformat As String) As String
        '****************************************************************************************************************
        ' Purpose:    Converts any date including empty and '?' and 'now' into a date with the following formats-
        '* "MMMM d, yyyy" '[June 20, 2023] The original Word date format
        '* "julian" returns 'yyyyMMdd'
        '* Any other format is passed to Format
        ' A date prefixed with "julian" is read as 'yyyyMMdd'
        '****************************************************************************************************************

        '-------------------------------------------------------------------------------------
        ' Converts either an empty or ? string to 'January 1, 2000' so it can be formatted into anything else
        '-------------------------------------------------------------------------------------
        If lformat = "mmmm d, yyyy" Then
            lformat = "MMMM d, yyyy"

        End If

        Dim retval As String

        Dim local_date As Date
        If ldate = "now" Then
            local_date = DateAndTime.Now

        ElseIf Mid(ldate, 1, 6) = "julian" Then
            ldate = Mid(ldate, 7)

            ' We are assuming an input format of 20160615
            ' Calculate Year, Month Day and convert short to long Month, and and remoove leading zero
            '-----------------------------------------------------------------------------------
            Dim local_year As String
            Dim local_month As String
            Dim local_long_month As String
            Dim local_day As String

            local_year = Mid(ldate, 1, 4)
            local_month = Mid(ldate, 5, 2)
            local_long_month = m_date_calc_month_long(local_month)
            local_day = Mid(ldate, 7, 2)
            ' CInt removes the leading zero of the day; for example, "05" becomes 5, so the
            ' rebuilt text reads "June 5", not "June 05".
            local_day = CStr(CInt(local_day))

            '- concatenate new date link formatted by _long_month and integer date/no 0
            ldate = local_long_month & " " & local_day & ", " & local_year

            ' Test that date can be deciphered by windows check
            '---------------------------------------------------
            If IsDate(ldate) Then
                local_date = CDate(ldate)
            Else
                local_date = CDate(G_DATE_JAN_2000)
            End If

        Else
            ' Remove the suffixes that AlriFen can append to a look-up date
            If ldate Like "* (expired)" Then
                ldate = Replace(ldate, " (expired)", "")
            End If
            If ldate Like "* (Expired)" Then
                ldate = Replace(ldate, " (Expired)", "")
            End If
            If ldate Like "* (MES Expired)" Then
                ldate = Replace(ldate, " (MES Expired)", "")
            End If


            If IsDate(ldate) Then
                local_date = CDate(ldate)
            Else
                local_date = CDate(G_DATE_JAN_2000)
            End If

        End If

        Select Case lformat
            Case "MMMM d, yyyy"
                retval = Format(local_date, lformat)
            Case "dd/mm/yy"
                retval = Format(local_date, lformat)
            Case "julian"
                retval = Format(local_date, "yyyyMMdd")
            Case Else
                retval = Format(local_date, lformat)
        End Select

        Return retval

    End Function

    ''' <summary>
    ''' Returns True on the first element equal to the string. Each element is converted to String
    ''' for the comparison, so any enumerable of strings can be passed, such as the inline arrays
    ''' used throughout.
    ''' </summary>
    Public Function m_member(lstring As String, larray As Object) As Boolean
        ' ********************************************************************************************
        ' Purpose: Returns True if the string is a member of the array
        ' ********************************************************************************************

        Dim retval As Boolean
        retval = False
        Dim itm As String
        For Each itm In larray
            If itm = lstring Then
                retval = True
                Exit For
            End If
        Next

        Return retval

    End Function


    ''' <summary>
    ''' SetValue creates the key if needed and writes the value as a string.
    ''' </summary>
    Public Function m_vl_registry_write(lregistry_path As String, lregistry_key As String, lregistry_value As String) As String
        '******************************************************************************************************
        '* Purpose: Writes the registry value given registry path and key
        '******************************************************************************************************

        My.Computer.Registry.SetValue(lregistry_path, lregistry_key, lregistry_value)
        Return "ok"

    End Function

    ''' <summary>
    ''' GetValue returns Nothing both when the key is missing and when the value name is missing,
    ''' and both cases give "". Callers therefore use "" as the "not set yet" signal.
    ''' </summary>
    Public Function m_vl_registry_read(lregistry_path As String, lregistry_key As String) As String
        ' Purpose: Reads the registry value given registry path and key
        ' If the value is not found then it returns ""
        Dim registry_value As Object
        registry_value = My.Computer.Registry.GetValue(lregistry_path, lregistry_key, Nothing)

        If IsNothing(registry_value) Then
            Return ""
        Else
            Return registry_value.ToString
        End If
    End Function

    ''' <summary>
    ''' The seconds are converted to milliseconds for Thread.Sleep. The call blocks the UI thread
    ''' for the whole wait.
    ''' </summary>
    Public Sub m_wait(lseconds As Single)
        '****************************************************************************************************************
        '*  Purpose:  Route subroutine to put the script to sleep.
        '****************************************************************************************************************
        System.Threading.Thread.Sleep(lseconds * 1000)
    End Sub

    ''' <summary>
    ''' Opens the lock request page in the default browser; nothing on the form changes.
    ''' </summary>
    Private Sub m_request_lock_button_click(sender As Object, e As EventArgs) Handles request_lock_button.Click

        System.Diagnostics.Process.Start("https://licensing.example/cloud_lock_request_form.htm")

    End Sub
    ''' <summary>
    ''' Runs the activate flow, which ends the program when it finishes.
    ''' </summary>
    Private Sub m_activate_license_button_click(sender As Object, e As EventArgs) Handles activate_license_button.Click
        '-------------------------------
        m_cp_cloud_key_status("activate_license")

    End Sub
    ''' <summary>
    ''' Runs the return flow, which ends the program when it finishes.
    ''' </summary>
    Private Sub m_return_license_button_click(sender As Object, e As EventArgs) Handles return_license_button.Click
        '--------------------------------------------------------------------
        m_cp_cloud_key_status("return_license")

    End Sub

    ''' <summary>
    ''' The OK button runs the same activate flow as the Activate button.
    ''' </summary>
    Private Sub m_ok_button_click(sender As Object, e As EventArgs) Handles ok_button.Click

        m_cp_cloud_key_status("activate_license")

    End Sub

    ''' <summary>
    ''' End stops the process immediately, without closing the form normally.
    ''' </summary>
    Private Sub m_cancel_button_click(sender As Object, e As EventArgs) Handles cancel_button.Click
        End

    End Sub

    Private Sub m_help_button() Handles help_button.Click
        ' Purpose: Calls the Web to open a AlriFen help file
        '************************************************************************
        System.Diagnostics.Process.Start("https://www.licensing.example/download/quick_start_guide.pdf")

    End Sub
    ''' <summary>
    ''' Shows the license manager build tag, then opens the same help document as the main help
    ''' button.
    ''' </summary>
    Private Sub m_help_button_small() Handles MyBase.HelpButtonClicked
        ' Purpose: Shows the build date and calls the Web to open a AlriFen help file
        '************************************************************************
        MessageBox.Show("License Manager Build Date :" & G_LICENSE_MANAGER_BUILD_DATE)
        m_help_button()

    End Sub

    ''' <summary>
    ''' Maps a key name to a form text box. An unknown key shows an error box but still returns
    ''' "ok", so callers cannot tell that nothing was set.
    ''' </summary>
    Public Function m_set_tile(lkey As String, lvalue As String) As String
        ' Purpose: Sets the text inside a tile
        ' *********************************************************************************
        If lkey = "login_email" Then
            login_email.Text = lvalue
        ElseIf lkey = "lock_type" Then
            lock_type.Text = lvalue
        ElseIf lkey = "lock_number" Then
            lock_number.Text = lvalue
        ElseIf lkey = "expiry_date" Then
            expiry_date.Text = lvalue
        ElseIf lkey = "mes_expiry_date" Then
            mes_expiry_date.Text = lvalue
        ElseIf lkey = "dt_editbox" Then
            dt_editbox.Text = lvalue
        ElseIf lkey = "st_editbox" Then
            st_editbox.Text = lvalue
        ElseIf lkey = "l3d_editbox" Then
            l3d_editbox.Text = lvalue
        ElseIf lkey = "de_editbox" Then
            de_editbox.Text = lvalue
        ElseIf lkey = "rc_editbox" Then
            rc_editbox.Text = lvalue
        Else
            MsgBox("Error 6365")
        End If
        Return "ok"

    End Function

    ''' <summary>
    ''' Only the email, lock number and five product boxes can be read. Any other key, including
    ''' lock_type and the date boxes, shows an error and returns "".
    ''' </summary>
    Public Function m_get_tile(lkey As String) As String
        ' Purpose: Gets the text inside a tile
        ' *********************************************************************************
        Dim retval As String

        If lkey = "login_email" Then
            retval = login_email.Text
        ElseIf lkey = "lock_number" Then
            retval = lock_number.Text
        ElseIf lkey = "dt_editbox" Then
            retval = dt_editbox.Text
        ElseIf lkey = "st_editbox" Then
            retval = st_editbox.Text
        ElseIf lkey = "l3d_editbox" Then
            retval = l3d_editbox.Text
        ElseIf lkey = "de_editbox" Then
            retval = de_editbox.Text
        ElseIf lkey = "rc_editbox" Then
            retval = rc_editbox.Text
        Else
            MsgBox("Error 2365")
            retval = ""
        End If
        Return retval

    End Function


End Class
