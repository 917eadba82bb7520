Public Class LicenceTests

    <Fact>
    Public Sub CheckGetLicenceShowsTheTillsNumber()
        Till.ClearSettings()
        ' An empty journal is enough here, since these tests only need the till to answer the
        ' version query with its licence number.
        Using till As New Till({})
            Dim form = Window.Open()
            Try
                Assert.Equal(Till.Licence, Field(form, "ICR_Licence").Text)
                ' The till answers but no valid serial is stored, so the connection reads INVALID
                ' EPOS rather than EPOS OFFLINE.
                Assert.Equal("INVALID EPOS", Field(form, "ConnStatus").Text)
                Assert.Equal("BAD LICENCE KEY", Field(form, "ValidLicence").Text)

                Field(form, "ICR_Licence").Text = ""
                Click(form, "Button1")
                Assert.Equal(Till.Licence, Field(form, "ICR_Licence").Text)
            Finally
                form.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ValidateSerialKeepsAWrongSerialAndRefusesIt()
        Till.ClearSettings()
        Using till As New Till({})
            Dim form = Window.Open()
            Field(form, "SerialNo").Text = "WRONG123"
            Click(form, "Button2")
            Assert.Equal("BAD LICENCE KEY", Field(form, "ValidLicence").Text)
            form.Close()

            ' Reopening shows the refused serial was still saved under this licence.
            form = Window.Open()
            Try
                Assert.Equal("WRONG123", Field(form, "SerialNo").Text)

                ' Message 22 with an empty value goes in before the blank serial, which must still
                ' come out as BAD LICENCE KEY.
                form.MessageReceived(22, "")
                Field(form, "SerialNo").Text = ""
                Click(form, "Button2")
                Assert.Equal("BAD LICENCE KEY", Field(form, "ValidLicence").Text)
            Finally
                form.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SettingsAreKeptOnlyBehindAValidLicence()
        Till.ClearSettings()
        Using till As New Till({})
            Dim form = Window.Open()
            Field(form, "DVR_IP").Text = "127.0.0.1"
            form.Close()

            form = Window.Open()
            ' The address typed before any licence was accepted was not kept.
            Assert.Equal("", Field(form, "DVR_IP").Text)
            ' Message 22 with VALID LICENCE puts the form behind the licence, so the values set
            ' next are saved on close and read back below.
            form.MessageReceived(22, "VALID LICENCE")
            Field(form, "TillPass").Text = "secret"
            Field(form, "DVR_IP").Text = "127.0.0.1"
            Field(form, "DVR_Port").Text = "9000"
            Field(form, "TraceBox4").Text = "TILL1"
            Field(form, "CurrSymbol").Text = "£"
            Box(form, "DitchCurrency").Checked = True
            Box(form, "PriceFavours").Checked = True
            form.Close()

            form = Window.Open()
            Try
                Assert.Equal("secret", Field(form, "TillPass").Text)
                Assert.Equal("127.0.0.1", Field(form, "DVR_IP").Text)
                Assert.Equal("9000", Field(form, "DVR_Port").Text)
                Assert.Equal("TILL1", Field(form, "TraceBox4").Text)
                Assert.Equal("£", Field(form, "CurrSymbol").Text)
                Assert.True(Box(form, "DitchCurrency").Checked)
                Assert.True(Box(form, "PriceFavours").Checked)
            Finally
                form.Close()
            End Try
        End Using
    End Sub
End Class
