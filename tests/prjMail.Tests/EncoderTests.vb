''' <summary>
''' Checks the encoder window that -ENCODER opens: a text encoded with btnEncode comes back through
''' btnDecode, and text that is no code decodes to an empty box. Every read and click runs on the
''' form's thread through OnForm. The form is closed in Finally so that the next StartForm in the
''' collection finds no Form1 still open.
''' </summary>
<Collection("mail")>
Public Class EncoderTests
    <Fact>
    Public Sub EncodeThenDecodeGivesThePlainTextBack()
        Dim form As prjMail.Form1 = StartForm("-ENCODER")
        Try
            Assert.Equal("Encode Password!", OnForm(form, Function() form.Text))
            Dim code As String = OnForm(form, Function()
                                                  form.txtFreeText.Text = "secret"
                                                  ClickButton(form.btnEncode)
                                                  Return form.txtEncoded.Text
                                              End Function)
            ' Six bytes fill one Blowfish block of eight: three digits for each.
            Assert.Matches("^[0-9]{24}$", code)
            ' The free text is cleared first, so an equal result can only come from decoding the
            ' code still in txtEncoded.
            Assert.Equal("secret", OnForm(form, Function()
                                                    form.txtFreeText.Text = ""
                                                    ClickButton(form.btnDecode)
                                                    Return form.txtFreeText.Text
                                                End Function))
            Assert.Equal("", OnForm(form, Function()
                                              form.txtEncoded.Text = "no code here"
                                              ClickButton(form.btnDecode)
                                              Return form.txtFreeText.Text
                                          End Function))
        Finally
            CloseForm(form)
        End Try
    End Sub
End Class
