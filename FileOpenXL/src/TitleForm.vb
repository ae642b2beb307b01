''' <summary>
''' Provides a modal dialog whose OK and Cancel buttons close it and report the choice through
''' DialogResult, plus a public function that escapes text for use inside XML. The function runs a
''' fixed chain of Replace calls over one working string, each step feeding the next, so the order
''' of steps decides the output. Ampersands go first, then single characters are swapped for plain
''' characters, named entities or numeric character references, and CR+LF pairs are stripped last.
''' The button handlers and the function share no fields or other state.
''' </summary>
Public Class TitleForm

    ''' <summary>
    ''' Setting DialogResult before Close lets the code that showed the form with ShowDialog read OK
    ''' once that call returns.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same pattern as the OK handler, so the caller of ShowDialog gets Cancel back instead of OK.
    ''' </summary>
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns TextIn with characters escaped or replaced for XML text, for example "a&lt;b" &amp;
    ''' vbCrLf becomes "a&amp;lt;b". An empty input comes back as an empty string, and so does
    ''' Nothing, because VB's = operator treats a Nothing string like "".
    ''' </summary>
    Public Function ValidXmlText(TextIn As String) As String

        ValidXmlText = vbNullString

        If TextIn = "" Then
            ValidXmlText = ""
        Else

            ' Each Replace returns a new string that is stored back in clean, so every step works
            ' on the output of all earlier steps.
            Dim clean As String = TextIn
            ' Ampersands must be escaped before any other step, because later steps insert
            ' entities that begin with "&"; if this ran last, "<" would end up as "&amp;lt;"
            ' instead of "&lt;".
            clean = Replace(clean, "&", "&amp;")
            ' This step runs after the ampersand step, so the "&" it inserts is never escaped
            ' again. A later Chr(163) step writes the same reference.
            clean = Replace(clean, "£", "&#163;")
            clean = Replace(clean, "„", " ")
            clean = Replace(clean, Chr(148), """")
            clean = Replace(clean, Chr(153), "™")
            clean = Replace(clean, Chr(133), "…")
            clean = Replace(clean, Chr(137), "‰")
            ' Chr goes through the current ANSI code page while ChrW takes the number as a Unicode
            ' code point, so this step swaps one for the other wherever the two differ.
            clean = Replace(clean, Chr(144), ChrW(144))
            clean = Replace(clean, Chr(145), "‘")
            clean = Replace(clean, Chr(146), "’")
            clean = Replace(clean, Chr(147), """")
            clean = Replace(clean, Chr(148), """")
            clean = Replace(clean, Chr(149), "•")
            clean = Replace(clean, Chr(150), "–")
            clean = Replace(clean, Chr(151), "—")
            clean = Replace(clean, Chr(152), "˜")
            clean = Replace(clean, Chr(153), "™")
            clean = Replace(clean, Chr(154), "š")
            clean = Replace(clean, Chr(155), "›")
            clean = Replace(clean, Chr(156), "œ")
            clean = Replace(clean, Chr(157), ChrW(157))
            clean = Replace(clean, Chr(158), "ž")
            clean = Replace(clean, Chr(159), "Ÿ")
            ' Chr(160) becomes an ordinary space rather than a character reference.
            clean = Replace(clean, Chr(160), " ")
            clean = Replace(clean, Chr(162), "&cent;")
            ' Quotes are escaped only after the earlier steps that turn Chr(147) and Chr(148) into
            ' straight quotes, so those characters also come out as "&quot;".
            clean = Replace(clean, """", "&quot;")
            ' From here on, each Chr(n) becomes "&#n;" with the same number, so Chr(200) gives
            ' "&#200;". The ampersand step has already run, so "&" & Chr(200) ends up as
            ' "&amp;&#200;", not a double-escaped reference.
            clean = Replace(clean, Chr(163), "&#163;")
            clean = Replace(clean, Chr(164), "&#164;")
            clean = Replace(clean, Chr(165), "&#165;")
            clean = Replace(clean, Chr(166), "&#166;")
            clean = Replace(clean, Chr(167), "&#167;")
            clean = Replace(clean, Chr(168), "&#168;")
            clean = Replace(clean, Chr(169), "&#169;")
            clean = Replace(clean, Chr(170), "&#170;")
            clean = Replace(clean, Chr(171), "&#171;")
            clean = Replace(clean, Chr(172), "&#172;")
            clean = Replace(clean, Chr(173), "&#173;")
            clean = Replace(clean, Chr(174), "&#174;")
            clean = Replace(clean, Chr(176), "&#176;")
            clean = Replace(clean, Chr(177), "&#177;")
            clean = Replace(clean, Chr(178), "&#178;")
            clean = Replace(clean, Chr(179), "&#179;")
            clean = Replace(clean, Chr(180), "&#180;")
            clean = Replace(clean, Chr(181), "&#181;")
            ' Angle brackets come after the ampersand step, so "&lt;" and "&gt;" keep their
            ' leading "&".
            clean = Replace(clean, "<", "&lt;")
            clean = Replace(clean, ">", "&gt;")
            ' The remaining steps insert only "&", "#", digits and ";", which introduces no "<" or
            ' ">" for the steps above to catch.
            clean = Replace(clean, Chr(182), "&#182;")
            clean = Replace(clean, Chr(183), "&#183;")
            clean = Replace(clean, Chr(186), "&#186;")
            clean = Replace(clean, Chr(187), "&#187;")
            clean = Replace(clean, Chr(188), "&#188;")
            clean = Replace(clean, Chr(189), "&#189;")
            clean = Replace(clean, Chr(190), "&#190;")
            clean = Replace(clean, Chr(191), "&#191;")
            clean = Replace(clean, Chr(192), "&#192;")
            clean = Replace(clean, Chr(193), "&#193;")
            clean = Replace(clean, Chr(194), "&#194;")
            clean = Replace(clean, Chr(195), "&#195;")
            clean = Replace(clean, Chr(196), "&#196;")
            clean = Replace(clean, Chr(197), "&#197;")
            clean = Replace(clean, Chr(198), "&#198;")
            clean = Replace(clean, Chr(199), "&#199;")
            clean = Replace(clean, Chr(200), "&#200;")
            clean = Replace(clean, Chr(201), "&#201;")
            clean = Replace(clean, Chr(202), "&#202;")
            clean = Replace(clean, Chr(203), "&#203;")
            clean = Replace(clean, Chr(204), "&#204;")
            clean = Replace(clean, Chr(205), "&#205;")
            clean = Replace(clean, Chr(206), "&#206;")
            clean = Replace(clean, Chr(207), "&#207;")
            clean = Replace(clean, Chr(208), "&#208;")
            clean = Replace(clean, Chr(209), "&#209;")
            clean = Replace(clean, Chr(210), "&#210;")
            clean = Replace(clean, Chr(211), "&#211;")
            clean = Replace(clean, Chr(212), "&#212;")
            clean = Replace(clean, Chr(213), "&#213;")
            clean = Replace(clean, Chr(214), "&#214;")
            clean = Replace(clean, Chr(215), "&#215;")
            clean = Replace(clean, Chr(216), "&#216;")
            clean = Replace(clean, Chr(217), "&#217;")
            clean = Replace(clean, Chr(218), "&#218;")
            clean = Replace(clean, Chr(219), "&#219;")
            clean = Replace(clean, Chr(220), "&#220;")
            clean = Replace(clean, Chr(221), "&#221;")
            clean = Replace(clean, Chr(222), "&#222;")
            clean = Replace(clean, Chr(223), "&#223;")
            clean = Replace(clean, Chr(224), "&#224;")
            clean = Replace(clean, Chr(225), "&#225;")
            clean = Replace(clean, Chr(226), "&#226;")
            clean = Replace(clean, Chr(227), "&#227;")
            clean = Replace(clean, Chr(228), "&#228;")
            clean = Replace(clean, Chr(229), "&#229;")
            clean = Replace(clean, Chr(230), "&#230;")
            clean = Replace(clean, Chr(231), "&#231;")
            clean = Replace(clean, Chr(232), "&#232;")
            clean = Replace(clean, Chr(233), "&#233;")
            clean = Replace(clean, Chr(234), "&#234;")
            clean = Replace(clean, Chr(235), "&#235;")
            clean = Replace(clean, Chr(236), "&#236;")
            clean = Replace(clean, Chr(237), "&#237;")
            clean = Replace(clean, Chr(238), "&#238;")
            clean = Replace(clean, Chr(239), "&#239;")
            clean = Replace(clean, Chr(240), "&#240;")
            clean = Replace(clean, Chr(241), "&#241;")
            clean = Replace(clean, Chr(242), "&#242;")
            clean = Replace(clean, Chr(243), "&#243;")
            clean = Replace(clean, Chr(244), "&#244;")
            clean = Replace(clean, Chr(245), "&#245;")
            clean = Replace(clean, Chr(246), "&#246;")
            clean = Replace(clean, Chr(247), "&#247;")
            clean = Replace(clean, Chr(248), "&#248;")
            clean = Replace(clean, Chr(249), "&#249;")
            clean = Replace(clean, Chr(250), "&#250;")
            clean = Replace(clean, Chr(251), "&#251;")
            clean = Replace(clean, Chr(252), "&#252;")
            clean = Replace(clean, Chr(253), "&#253;")
            clean = Replace(clean, Chr(254), "&#254;")
            clean = Replace(clean, Chr(255), "&#255;")
            ' Runs after all escaping and removes only the CR+LF pair, so "a" & vbCrLf & "b" gives
            ' "ab", while a lone CR or LF stays in the output.
            clean = Replace(clean, vbCrLf, "")
            ValidXmlText = clean

        End If

    End Function

End Class
