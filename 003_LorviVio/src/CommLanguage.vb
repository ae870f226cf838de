''' <summary>
''' Turns a language name into three kinds of output: a short language code, a six-line list of
''' purchase benefits in that language, and a localized label for the online forum. getLangCode and
''' langOnlineForum match the name exactly and are case-sensitive, while PurchaseBenefits.getLang
''' lowercases its input before matching. Each member is Shared, keeps no state and builds its
''' answer on every call, so the members can be called in any order. The accepted names differ
''' between members: "Deutsch" is recognised by getLang and langOnlineForum, but
''' getLangCode("Deutsch") falls to its default and returns "en".
''' </summary>
Public Class CommLanguage

    ''' <summary>
    ''' The match is exact, so "french" or "French " (with a trailing space) falls to Case Else and
    ''' yields "en". Several names share one code: "PortugueseBrazil" and "Portuguese" both return
    ''' "pt", and "Janpanese" and "Japanese" both return "jp".
    ''' </summary>
    Public Shared Function getLangCode(ByVal langName As String) As String
        Select Case langName
            Case "French"
                Return "fr"
            Case "German"
                Return "de"
            Case "Italian"
                Return "it"
            Case "Spanish"
                Return "es"
            Case "PortugueseBrazil", "Portuguese"
                Return "pt"
            Case "Dutch", "Nederlands"
                Return "nl"
            Case "Janpanese", "Japanese"
                Return "jp"
            Case "ChineseSimplified"
                Return "hk"
            Case "ChineseTraditional"
                Return "tw"
            ' Norwegian, Polish, Romanian, Russian and Turkish are listed explicitly so that they
            ' return an empty string and not the "en" default.
            Case "Norwegian"
                Return ""
            Case "Polish"
                Return ""
            Case "Romanian"
                Return ""
            Case "Russian"
                Return ""
            Case "Turkish"
                Return ""
            ' Any name not listed above ends here, including "English", which has no Case of its
            ' own.
            Case Else
                Return "en"
        End Select
    End Function

    ''' <summary>
    ''' Holds the localized selling points for a purchase screen, with one fixed set of lines per
    ''' language.
    ''' </summary>
    Public Class PurchaseBenefits
        ''' <summary>
        ''' The default "English" is used only when the caller omits the argument. Because the name
        ''' is lowercased first, "ITALIAN" and "Italian" both select the Italian lines. Passing
        ''' Nothing explicitly makes langName.ToLower throw.
        ''' </summary>
        Public Shared Function getLang(Optional ByVal langName As String = "English") As ArrayList
            ' A new list is created on every call, so a caller can change the returned list
            ' without affecting later calls.
            Dim benefits As New ArrayList
            Select Case langName.ToLower
                Case "english"
                    benefits.Add("Fully-featured pro version")
                    benefits.Add("Free upgrades of future versions")
                    benefits.Add("Free lifetime technical support by email")
                    benefits.Add("Safe, stable, reliable and always work")
                    benefits.Add("Prompt releases and security updates")
                    benefits.Add("30-day money back guarantee")
                Case "french"
                    benefits.Add("Version professionnelle multifonctions")
                    benefits.Add("Mises à niveau gratuites vers les versions ultérieures ")
                    benefits.Add("Support technique par email gratuit et sans limite dans le temps")
                    benefits.Add("Sûr, stable, fiable et toujours opérationnel")
                    benefits.Add("Mises à jour logicielles et de sécurité rapides")
                    benefits.Add("Garantie de remboursement de 30 jours ")
                Case "portuguese", "portuguesebrazil"
                    benefits.Add("Versão profissional completa")
                    benefits.Add("Atualizações grátis de futuras versões")
                    benefits.Add("Apoio técnico permanente por e-mail")
                    benefits.Add("Seguro, estável, fiável e sempre funcionando")
                    benefits.Add("Lançamentos pontuais e atualizações de segurança")
                    benefits.Add("Garantia de reembolso de 30 dias")
                Case "spanish"
                    benefits.Add("Versión profesional completa")
                    benefits.Add("Actualizaciones gratuitas en futuras versiones")
                    benefits.Add("Asistencia técnica permanente por email")
                    benefits.Add("Seguro, estable, fiable y funciona siempre")
                    benefits.Add("Puntualidad en los lanzamientos y actualizaciones de seguridad")
                    benefits.Add("Garantía de reembolso de 30 días")
                Case "dutch"
                    benefits.Add("Professionele versie met alle functies")
                    benefits.Add("Gratis updates voor toekomstige versies")
                    benefits.Add("Levenslange gratis technische ondersteuning per email")
                    benefits.Add("Veilig, stabiel, betrouwbaar en werkt altijd")
                    benefits.Add("Stipte veiligheids updates")
                    benefits.Add("30 dagen niet-goed-geld-terug garantie")
                Case "italian"
                    benefits.Add("Versione Pro completa di funzionalità")
                    benefits.Add("Aggiornamenti gratuiti di versioni future")
                    benefits.Add("Assistenza tecnica gratuita via email per sempre")
                    benefits.Add("Sicuro, stabile, affidabile e sempre funzionante")
                    benefits.Add("Aggiornamenti di versioni e sicurezza sempre disponibili")
                    benefits.Add("Garanzia 30 Giorni Soddisfatti o Rimborsati")
                Case "janpanese", "japanese"
                    benefits.Add("全機能が装備されたポロバージョン")
                    benefits.Add("新バージョンが無料でアップデートされる")
                    benefits.Add("生涯無料でテクニックサポートを提供する")
                    benefits.Add("安全しかも安定で、信頼性が高く、動作がうまくいける")
                    benefits.Add("リリーズとセキュリティのアップデートを提示する")
                    benefits.Add("30日間の返金保証")
                Case "german", "deutsch"
                    benefits.Add("Pro-Version mit unzähligen Funktionen")
                    benefits.Add("Kostenlose Upgrades auf zukünftige Versionen")
                    benefits.Add("Kostenloser lebenslanger E-Mail-Support")
                    benefits.Add("Sicher, stabil, zuverlässig und funktioniert immer")
                    benefits.Add("Schnelle Veröffentlichungen und Sicherheitsupdates")
                    benefits.Add("30 Tage Geld-zurück-Garantie ")
                ' ToLower leaves "中文" unchanged, so it matches as written. Both Chinese variants
                ' get the same lines.
                Case "中文", "chinesesimplified", "chinesetraditional"
                    benefits.Add("功能完善的专业版软件")
                    benefits.Add("可免费升级软件")
                    benefits.Add("提供终身免费的技术支持和服务")
                    benefits.Add("安全，稳定，可靠，持久可用")
                    benefits.Add("及时发布安全更新")
                    benefits.Add("30天内不满意无条件退款 ")
            End Select
            ' Every matched branch adds exactly six entries in the same order: features, upgrades,
            ' support, reliability, updates, refund. There is no Case Else, so an unmatched name
            ' such as "norwegian" returns an empty list, with Count = 0, and not the English
            ' lines.
            Return benefits
        End Function
    End Class

    ''' <summary>
    ''' Holds per-language text for individual UI labels.
    ''' </summary>
    Public Class Langs
        ''' <summary>
        ''' This is a read-only property that takes a parameter and is read as
        ''' Langs.langOnlineForum("Japanese"). The match is case-sensitive, so "japanese" falls to
        ''' Case Else and returns "Forum".
        ''' </summary>
        Public Shared ReadOnly Property langOnlineForum(ByVal langName As String) As String
            Get
                Select Case langName
                    Case "French"
                        Return "Forum"
                    Case "German", "Deutsch"
                        Return "Forum"
                    Case "Italian"
                        Return "Foro"
                    Case "Spanish"
                        Return "Foro"
                    Case "PortugueseBrazil", "Portugese"
                        Return "Fórum"
                    Case "Japanese"
                        Return "フォーラム"
                    Case "Dutch", "Nederlands"
                        Return "Forum"
                    Case "ChineseSimplified"
                        Return "在线论坛"
                    Case "ChineseTraditional"
                        Return "論壇"
                    Case "Norwegian"
                        Return "Forum"
                    Case "Polish"
                        Return "Forum"
                    Case "Romanian"
                        Return "For"
                    Case "Russian"
                        Return "форум"
                    Case "Turkish"
                        Return "Forum"
                    Case "Ukrainian"
                        Return "форум"
                    ' The default text is the same as that of many of the explicit cases above, so
                    ' for those languages, listing them changes no output.
                    Case Else
                        Return "Forum"
                End Select
            End Get
        End Property
    End Class

End Class
