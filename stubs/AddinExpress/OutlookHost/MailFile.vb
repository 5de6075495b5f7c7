' Stands in for a mail arriving at Outlook: reads a MIME mail file (.eml, with the MimeKit package)
' and files it in the Inbox through the Outlook stand-in's DeliverMail, which raises NewMailEx.
' Attachments are written to a temporary folder first, as DeliverMail takes their paths.
Imports MimeKit

Namespace OutlookHost

    Public Module MailFile

        Public Function Deliver(app As Olk.Application, fileName As String) As Olk.MailItem
            Dim message = MimeMessage.Load(fileName)
            Dim sender = message.From.Mailboxes.FirstOrDefault()
            Dim attachDir = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "OutlookHost", Guid.NewGuid().ToString("N"))
            Dim files As New List(Of String)
            For Each part In message.Attachments.OfType(Of MimePart)()
                Directory.CreateDirectory(attachDir)
                Dim file = System.IO.Path.Combine(attachDir, If(part.FileName, "attachment" & files.Count))
                Using stream = System.IO.File.Create(file)
                    part.Content.DecodeTo(stream)
                End Using
                files.Add(file)
            Next
            Return app.DeliverMail(If(sender Is Nothing, "", If(sender.Name <> "", sender.Name, sender.Address)),
                                   If(sender Is Nothing, "", sender.Address),
                                   String.Join("; ", message.To.Mailboxes.Select(Function(m) m.Address)),
                                   If(message.Subject, ""),
                                   If(message.TextBody, ""),
                                   message.HtmlBody,
                                   files,
                                   String.Join("; ", message.Cc.Mailboxes.Select(Function(m) m.Address)))
        End Function

    End Module

End Namespace
