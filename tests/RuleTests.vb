' The rules the jobs rest on: the registry codes, the date checks and the CAD release detection.
Public Class RuleTests

    <Fact>
    Public Sub Email_needs_one_at_sign_and_a_dot()
        Using dialog As New m_serial()
            ' Malformed addresses give the string "false", not a Boolean: no at sign, two at
            ' signs, or no dot at all; a blank address gives the "?" placeholder instead.
            Assert.Equal("false", dialog.m_cp_is_email_valid("user.example.com"))
            Assert.Equal("false", dialog.m_cp_is_email_valid("user@home@example.com"))
            Assert.Equal("false", dialog.m_cp_is_email_valid("user@example"))
            Assert.Equal("?", dialog.m_cp_is_email_valid(" "))
        End Using
    End Sub

    <Fact>
    Public Sub Lock_number_formats()
        Using dialog As New m_serial()
            ' For a cloud lock, one character too few, a wrong separator, or one changed character
            ' in the third group each give "false"; a blank gives "?".
            Assert.Equal("false", dialog.m_cp_is_lock_number_valid("Cloud", "ABCD-EFGH-IJ1K-LMNO-PQR"))
            Assert.Equal("false", dialog.m_cp_is_lock_number_valid("Cloud", "ABCD-EFGH-IJ1K-LMNOXPQRS"))
            Assert.Equal("false", dialog.m_cp_is_lock_number_valid("Cloud", "ABCD-EFGH-IJ2K-LMNO-PQRS"))
            Assert.Equal("?", dialog.m_cp_is_lock_number_valid("Cloud", " "))
            ' USB and Network locks return the cleaned number rather than a flag: the "usb-"
            ' prefix is dropped and letters upper-cased, while a network lock one character short
            ' is refused.
            Assert.Equal("1234ABCD", dialog.m_cp_is_lock_number_valid("USB", "usb-1234abcd"))
            Assert.Equal("1234ABCD", dialog.m_cp_is_lock_number_valid("Network", "1234ABCD"))
            Assert.Equal("false", dialog.m_cp_is_lock_number_valid("Network", "1234ABC"))
        End Using
    End Sub

    <Fact>
    Public Sub Registry_codes_read_back_what_was_written()
        ' ClearRegistry first keeps values from earlier tests out; each code below is written and
        ' then read back through the same method.
        ClearRegistry()
        Using d As New m_serial()
            ' Both a named license kind and a long-form date must come back unchanged from the
            ' stored code.
            For Each expiry In {"Full Copy", "March 1, 2030"}
                d.m_cp_cloud_lock_registry_read_write_expiry_date("write_to_registry", expiry)
                Assert.Equal(expiry, d.m_cp_cloud_lock_registry_read_write_expiry_date("read_from_registry", ""))
            Next
            d.m_cp_cloud_lock_registry_read_write_mes_expiry_date("write_to_registry", "March 1, 2030")
            Assert.Equal("March 1, 2030", d.m_cp_cloud_lock_registry_read_write_mes_expiry_date("read_from_registry", ""))

            For Each status In {"Activated", "Returned"}
                d.m_cp_cloud_lock_registry_read_write_login_status("write_to_registry", status)
                Assert.Equal(status, d.m_cp_cloud_lock_registry_read_write_login_status("read_from_registry", ""))
            Next
            ' A status outside the known set does not round-trip: "Reset" reads back as "Unknown".
            d.m_cp_cloud_lock_registry_read_write_login_status("write_to_registry", "Reset")
            Assert.Equal("Unknown", d.m_cp_cloud_lock_registry_read_write_login_status("read_from_registry", ""))

            For Each frequency In {"EveryUse", "EveryDay", "EveryWeek", "EveryMonth"}
                d.m_cp_cloud_lock_registry_read_write_check_frequency("write_to_registry", frequency)
                Assert.Equal(frequency, d.m_cp_cloud_lock_registry_read_write_check_frequency("read_from_registry", ""))
            Next
            ' Likewise a frequency outside the four known ones reads back as "EveryMonth".
            d.m_cp_cloud_lock_registry_read_write_check_frequency("write_to_registry", "Never")
            Assert.Equal("EveryMonth", d.m_cp_cloud_lock_registry_read_write_check_frequency("read_from_registry", ""))

            ' The products call takes five totals; a read returns the first and leaves the other
            ' four in the G_..._TOTAL_IN_REGISTRY fields.
            d.m_cp_cloud_lock_registry_read_write_products("write_to_registry", "1", "2", "3", "4", "5")
            Assert.Equal("1", d.m_cp_cloud_lock_registry_read_write_products("read_from_registry", "", "", "", "", ""))
            Assert.Equal({"2", "3", "4", "5"}, {d.G_ST_TOTAL_IN_REGISTRY, d.G_3D_TOTAL_IN_REGISTRY, d.G_DE_TOTAL_IN_REGISTRY, d.G_RC_TOTAL_IN_REGISTRY})

            ' The time stamp, digits around a dot, is expected back exactly as written.
            d.m_cp_cloud_lock_registry_read_write_login_time_stamp("write_to_registry", "20261216.14300000")
            Assert.Equal("20261216.14300000", d.m_cp_cloud_lock_registry_read_write_login_time_stamp("read_from_registry", ""))

            ' Writing the "?" placeholder as the lock reads back as an empty string.
            d.m_cp_cloud_lock_registry_read_write_lock_number("write_to_registry", "?")
            Assert.Equal("", d.m_cp_cloud_lock_registry_read_write_lock_number("read_from_registry", ""))

            ' Reading the timeout with nothing saved yields "3" and also stores it, as Saved
            ' proves.
            Assert.Equal("3", d.m_cp_cloud_lock_registry_read_write_timeout("read_from_registry", ""))
            Assert.Equal("3", Saved("CloudTimeout"))
        End Using
    End Sub

    <Fact>
    Public Sub Reset_returns_the_lock_with_nothing_to_run()
        ClearRegistry()
        Using d As New m_serial()
            d.m_cp_cloud_lock_registry_read_write_products("write_to_registry", "1", "1", "1", "1", "1")
            ' After all totals are set to "1", reset must mark the lock returned, put both expiry
            ' dates at G_DATE_JAN_2000, check on every use and zero all five totals;
            ' read_all("all") loads these into the fields asserted.
            d.m_cp_cloud_lock_registry_write_reset()
            d.m_cp_cloud_lock_registry_read_all("all")
            Assert.Equal("Returned", d.G_LOGIN_STATUS_IN_REGISTRY)
            Assert.Equal(d.G_DATE_JAN_2000, d.G_EXPIRY_DATE_IN_REGISTRY)
            Assert.Equal(d.G_DATE_JAN_2000, d.G_MES_EXPIRY_DATE_IN_REGISTRY)
            Assert.Equal("EveryUse", d.G_CHECK_FREQUENCY_IN_REGISTRY)
            Assert.Equal({"0", "0", "0", "0", "0"}, {d.G_DT_TOTAL_IN_REGISTRY, d.G_ST_TOTAL_IN_REGISTRY, d.G_3D_TOTAL_IN_REGISTRY, d.G_DE_TOTAL_IN_REGISTRY, d.G_RC_TOTAL_IN_REGISTRY})
        End Using
    End Sub

    <Fact>
    Public Sub License_expiry_date_decides_whether_products_run()
        Using d As New m_serial()
            ' A full copy runs, "Archive" counts as expired, a long-past date is expired and a
            ' far-future date runs.
            Assert.Equal("license_date_ok_to_run", d.m_cp_cloud_license_date_ok_to_run("Full Copy"))
            Assert.Equal("license_expired", d.m_cp_cloud_license_date_ok_to_run("Archive"))
            Assert.Equal("license_expired", d.m_cp_cloud_license_date_ok_to_run("January 1, 2001"))
            Assert.Equal("license_date_ok_to_run", d.m_cp_cloud_license_date_ok_to_run("January 1, 2099"))
        End Using
    End Sub

    <Fact>
    Public Sub Upgrade_date_is_checked_against_the_build_date_in_readme()
        ClearRegistry()
        ' The readme's third line carries the build date; the upgrade expiry passes only when it
        ' is not before that date, so the day before fails and the same day passes, and Boxes must
        ' record no message.
        Dim folder = InstallFolderWithReadme("March 1, 2026")
        Using d As New m_serial()
            Assert.Empty(Boxes(
                Sub()
                    Assert.Equal("March 1, 2026", d.m_get_build_date())
                    Assert.Equal("mes_expired", d.m_cp_cloud_build_date_ok_to_run("Archive"))
                    Assert.Equal("mes_expired", d.m_cp_cloud_build_date_ok_to_run("February 28, 2026"))
                    Assert.Equal("build_date_ok_to_run", d.m_cp_cloud_build_date_ok_to_run("March 1, 2026"))
                End Sub))

            ' With the readme gone, the build date falls back to a fixed far-future value and a
            ' single error box reports VB Error 73092.
            IO.File.Delete(IO.Path.Combine(folder, "readme.txt"))
            Dim buildDate As String = Nothing
            Dim shown = Boxes(Sub() buildDate = d.m_get_build_date())
            Assert.Equal("January 1, 2050", buildDate)
            Assert.Single(shown)
            Assert.EndsWith("VB Error 73092 - Cannot determine current AlriFen build date", shown(0))
        End Using
    End Sub

    <Fact>
    Public Sub Dates_convert_between_julian_and_long_forms()
        Using d As New m_serial()
            ' m_date_format reads "julian" followed by year, month and day digits and renders them
            ' with a .NET format string; going the other way it drops an " (Expired)" suffix, and
            ' text that is no date gives a fixed fallback value.
            Assert.Equal("March 1, 2026", d.m_date_format("julian20260301", "MMMM d, yyyy"))
            Assert.Equal("20261231", d.m_date_format("December 31, 2026 (Expired)", "julian"))
            Assert.Equal("20000101", d.m_date_format("not a date", "julian"))
            ' The suffix is added only to a date already past; a future date and a non-date
            ' license kind come back unchanged.
            Assert.Equal("January 1, 2001 (Expired)", d.m_cp_date_add_expired_suffix("January 1, 2001"))
            Assert.Equal("January 1, 2099", d.m_cp_date_add_expired_suffix("January 1, 2099"))
            Assert.Equal("Full Copy", d.m_cp_date_add_expired_suffix("Full Copy"))
        End Using
    End Sub

    <Fact>
    Public Sub Cad_release_with_nothing_installed_is_stored_as_unknown()
        ' With no CAD install found, the read stores "UNKNOWN" under CADRelease and returns the
        ' same value.
        ClearRegistry()
        Using d As New m_serial()
            Assert.Equal("UNKNOWN", d.m_cp_cloud_lock_registry_read_write_cad_release("read_from_registry", ""))
            Assert.Equal("UNKNOWN", Saved("CADRelease"))
        End Using
    End Sub

End Class
