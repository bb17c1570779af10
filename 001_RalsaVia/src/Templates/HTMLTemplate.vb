' Builds a built-in web template: the constructor draws an icon with a ringed help image, then
' stores an HTML page whose script sends the browser to a URL held between #meta# markers, and
' names it "Web".
Namespace Templates
<Serializable()> _
Public Class HTMLTemplate
    Inherits MultiMediaTemplate
    Public Sub New()
        MyBase.New()
        ' Scales Blank to a height of 65 and keeps its aspect ratio; / is floating-point division,
        ' so a 100-wide, 130-high image gives width CInt(0.5 * 100) = 50.
        Me.Icon = New System.Drawing.Bitmap(My.Resources.Blank, CInt(65 / My.Resources.Blank.Height * My.Resources.Blank.Width), 65)
        Dim g As Graphics = Graphics.FromImage(Me.Icon)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.DrawImage(My.Resources.help_icon1, New Rectangle(24, 34, 24, 24))
        Dim ellipsePen As New Pen(Color.FromArgb(100, 0, 0, 0))
        ' Draws a translucent ring one pixel inside the 24x24 help image bounds.
        g.DrawEllipse(ellipsePen, New Rectangle(25, 35, 21, 21))
        ' Releases the pen and drawing surface, but keeps the Icon bitmap.
        ellipsePen.Dispose()
        g.Dispose()
        Dim htmlBuilder As New System.Text.StringBuilder
        htmlBuilder.AppendLine("<html>")
        htmlBuilder.AppendLine("    <head>")
        htmlBuilder.AppendLine("        <title> #meta#Instruction Name#/meta# </title>")
        htmlBuilder.AppendLine("    </head>")
        htmlBuilder.AppendLine("    <body class=""b"">")
        htmlBuilder.AppendLine("        <script>")
        htmlBuilder.AppendLine("            var url='#meta#http://www.tutor-site.example#/meta#';")
        htmlBuilder.AppendLine("")
        htmlBuilder.AppendLine("")
        htmlBuilder.AppendLine("")
        htmlBuilder.AppendLine("            window.location=url;")
        htmlBuilder.AppendLine("        </script>")
        htmlBuilder.AppendLine("        <style>")
        htmlBuilder.AppendLine("             body.b{margin:0;padding:0;overflow:hidden}")
        htmlBuilder.AppendLine("        </style>")
        htmlBuilder.AppendLine("    </body>")
        htmlBuilder.AppendLine("</html>")
        Me.Html = htmlBuilder.ToString
        Me.Name = "Web"
    End Sub
    Public Overrides ReadOnly Property BuiltIn() As Boolean
        Get
            Return True
        End Get
    End Property
End Class
End Namespace
