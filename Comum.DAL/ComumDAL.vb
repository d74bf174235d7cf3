' Shared helpers behind the IComum interface: registry settings, address splitting, error text,
' XML loading into DataSets, competence (MMYYYY period) arithmetic, display masks, document check
' digits, file and zip handling, and single-value database lookups. Every database call goes
' through the one DataBaseDAL the constructor creates. InverteCompetencia turns MMYYYY into YYYYMM
' so periods compare as text, and CalculaCompetencia builds on it, UltimoDiaCompetencia and
' RetornaCompetenciaData. Many methods catch failures and rethrow them through FormataErro, which
' formats a message only once, so nested rethrows keep the first header. Several methods read
' shared state from FiltroInfo and SistemaImportacaoInfo instead of taking it as arguments.
Imports System.IO
Imports System.IO.Compression
Imports System.Web
Imports System.Xml
Imports System.Text
Imports DataBase.Modelo
Imports DataBase.DAL
Imports Comum.Modelo
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB.Helpers

''' <summary>
''' Holds no state of its own apart from the database helper, so instances can be created wherever a
''' helper is needed; each instance opens its own DataBaseDAL.
''' </summary>
Public Class ComumDAL
    Implements IComum

    ''' <summary>
    ''' Data access object that runs every query in this class, including the tabaux lookup in
    ''' SeparaEndereco and the company, supplier, client and municipality lookups. It is set once in
    ''' the constructor and never replaced.
    ''' </summary>
    Private ReadOnly objDataBase As DataBaseDAL

    Public Sub New()

        ' Created before any method runs, so the query helpers can use it without a null check.
        Me.objDataBase = New DataBaseDAL()

    End Sub

#Region " GetSaveSeting e SetSaveSeting "
    ''' <summary>
    ''' Reads or writes one value in the current user's VB program settings area of the registry,
    ''' keyed by application name, section and key. With GetSetting the value is returned through
    ''' pstrRetorno; with SaveSetting pstrRetorno supplies the value to write. Any other option
    ''' value leaves the registry and pstrRetorno unchanged.
    ''' </summary>
    Public Sub GetSaveSetting(ByVal pstrName As String, ByVal pstrSection As String, ByVal pstrKey As String, ByRef pstrRetorno As String, ByVal penuOpcao As EnuSetSaveSetting) Implements IComum.GetSaveSetting
        '*************************************************************************************
        '** Funcao: GetSaveSetting
        '**
        '** Descricao: Le informacoes de uma determinada chave do registro
        '** 
        '** Criacao: 24/02/2009
        '** Última modificação: 24/02/2009
        '*************************************************************************************
        Try

            ' The option decides the direction, so the same ByRef argument is output on read and
            ' input on write.
            If penuOpcao = EnuSetSaveSetting.GetSetting Then
                ' A missing key yields an empty string through the default argument, so callers
                ' never receive Nothing here.
                pstrRetorno = GetSetting(pstrName, pstrSection, pstrKey, "")
            ElseIf penuOpcao = EnuSetSaveSetting.SaveSetting Then
                ' SaveSetting creates the section and key when they do not exist yet.
                SaveSetting(pstrName, pstrSection, pstrKey, pstrRetorno)
            End If

        Catch excecao As Exception

            ' The failure is rethrown as a new Exception whose message FormataErro builds from the
            ' VB Err object and the caught exception.
            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))

        End Try

    End Sub

    ''' <summary>
    ''' Same read or write as GetSaveSetting, but the value travels as Object. On write it is handed
    ''' to SaveSetting, which takes text, so the value is converted to a string when it is stored;
    ''' on read pObjeto always receives a String.
    ''' </summary>
    Public Sub SetSaveSetting(ByVal pstrName As String, ByVal pstrSection As String, ByVal pstrKey As String, ByRef pObjeto As Object, ByVal penuOpcao As EnuSetSaveSetting) Implements IComum.SetSaveSetting
        '*************************************************************************************
        '** Funcao: SetSaveSetting
        '**
        '** Descricao: Le ou grava informacoes de uma determinada chave do registro
        '** 
        '** Criacao: 24/02/2009
        '** Última modificação: 24/02/2009
        '*************************************************************************************

        Try

            ' Branch chosen by penuOpcao; an option other than GetSetting or SaveSetting does
            ' nothing.
            If penuOpcao = EnuSetSaveSetting.GetSetting Then
                ' The default "" means a missing key puts an empty String into pObjeto, not
                ' Nothing.
                pObjeto = GetSetting(pstrName, pstrSection, pstrKey, "")
            ElseIf penuOpcao = EnuSetSaveSetting.SaveSetting Then
                ' pObjeto is converted to text for SaveSetting; an object that cannot be converted
                ' raises an error that the Catch below rewraps.
                SaveSetting(pstrName, pstrSection, pstrKey, pObjeto)
            End If

        Catch excecao As Exception

            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))

        End Try

    End Sub
#End Region

#Region "SeparaEndereco(ByRef pstrTipoLogradouro As String, ByRef pstrLogradouro As String, ByRef pstrNumero As String, ByRef pstrComplemento As String, pstrEndereco As String, Optional pstrEnderecoNumero As String = "")"
    ''' <summary>
    ''' Splits a free-form address into street type, street name, number and complement. The first
    ''' word is taken as the type, normalised by TrazTipoLogradouro and then replaced by its tabaux
    ''' code. The rest is cut at the first marker found, tried in this order: comma, " NRO", " KM", "
    ''' N ", the two further number markers, " S/N", hyphen, and finally the first digit. Example:
    ''' "RUA A 100" gives the code for "Rua", street "A" and number "100". pstrComplemento is not
    ''' cleared on entry, so callers pass it empty.
    ''' </summary>
    Public Sub SeparaEndereco(ByRef pstrTipoLogradouro As String, ByRef pstrLogradouro As String, ByRef pstrNumero As String, ByRef pstrComplemento As String, ByVal pstrEndereco As String, Optional ByVal pstrEnderecoNumero As String = "") Implements IComum.SeparaEndereco
        '*************************************************************************************
        '** Função: SeparaEndereco
        '**
        '** Descrição: Trata a string do endereco e separa em tipo de logradouro, repeticao, complemento
        '**
        '** Criação: 24/02/2014
        '** Última modificação: 24/02/2014
        '**
        '************************************************************************************* 

        Dim intEspaco As Short
        ' 0-based index of the second space in the number text, used to cut "marker number
        ' complement" groups after the marker and number.
        Dim intTipoComplemento As Short
        Dim intEspacoComplemento As Short
        Dim intEspacoComplemento1 As Short
        Dim intPosicaoPrimeiroEspaco As Short
        ' Stays True while the text after the type is kept whole as the street. The method sets it
        ' to False when it cuts the street at a marker or finds no type, and that False is what
        ' sends control into the number-splitting block.
        Dim blnTemNumero As Boolean
        ' True when the street was cut at a comma or hyphen; together with blnTipoComplemento1 it
        ' chooses where the complement starts.
        Dim blnTipoComplemento As Boolean
        Dim blnTemDigito As Boolean
        ' True when the number text still carries one of the number markers, so the cut is made at
        ' the second space instead of the first.
        Dim blnTipoComplemento1 As Boolean

        ' intEspaco is the 1-based position of the first space, 0 when there is none, and stays
        ' the split point between the type word and the rest for the whole method.
        Try

            '' Limpa Os Campos
            pstrTipoLogradouro = String.Empty
            pstrLogradouro = String.Empty
            pstrNumero = String.Empty

            '' Retira Os Espaco Em Branco Laterais 
            pstrEndereco = pstrEndereco.Trim()

            '' Mostra O Sequencial Do Primeiro Espaco
            intEspaco = InStr(1, pstrEndereco, " ")


            '' Se Tem Espaco 
            If intEspaco > 0 Then

                '' Pega A String Do Endereco Ate O Primeiro Espaco
                pstrTipoLogradouro = Microsoft.VisualBasic.Left(pstrEndereco, intEspaco).Trim()
                ' Only the first word is normalised here. An address without any space keeps its
                ' whole text as the type, unmapped.
                pstrTipoLogradouro = Me.TrazTipoLogradouro(pstrTipoLogradouro)

            Else
                '' Se Nao Existe Espaco Usa Toda A String Do Endereco
                pstrTipoLogradouro = pstrEndereco
            End If

            ' Any type text that starts with "PRA" and ends with "A", whatever lies between,
            ' becomes "PRACA" before the lookup.
            If Microsoft.VisualBasic.Left(pstrTipoLogradouro.ToUpper, 3) = "PRA" And Microsoft.VisualBasic.Right(pstrTipoLogradouro.ToUpper, 1) = "A" Then
                pstrTipoLogradouro = "PRACA"
            End If

            ' The type word is replaced by the code from the tabaux row whose accent-stripped
            ' upper-cased description matches. Both sides are compared without accents and in
            ' upper case. An empty result later counts as an unrecognised type.
            pstrTipoLogradouro = objDataBase.QuerySimples("select coalesce(t.codigo,'') from tabaux t where t.tabela = 'TipoLogradouro' and upper(gd_semacento(t.descricao)) = @tipo", New String() {"@tipo"}, New Object() {Me.SemAcento(pstrTipoLogradouro.ToUpper())})

            '' Se Existe Mais Informacao No Endereco 
            If intEspaco < pstrEndereco.Length Then

                ' The address was trimmed, so a space is never its last character; this condition
                ' therefore holds for every non-empty address and only an empty address skips the
                ' parsing block.
                blnTemNumero = True

                '' Pega O Logradouro
                pstrLogradouro = Me.SemAcento(Microsoft.VisualBasic.Right(pstrEndereco, pstrEndereco.Length - intEspaco).Trim())

                ' Reset before the marker search, because only the comma and hyphen branches set
                ' it.
                blnTipoComplemento = False

                ' Markers are tried in a fixed order and only the first one found is used, so a
                ' comma wins over " NRO" even when " NRO" comes earlier in the text.
                If InStr(1, pstrLogradouro, ",") > 0 Then

                    ' Both positions are 1-based InStr results. The first, less one, is the
                    ' length of the street text before the comma. The second is measured in the
                    ' full address and used to find where the number starts.
                    intPosicaoPrimeiroEspaco = InStr(1, pstrLogradouro, ",") - 1
                    intEspacoComplemento = InStr(1, pstrEndereco, ",")

                    ' A comma means whatever follows the number is treated as a complement.
                    blnTipoComplemento = True

                ElseIf InStr(1, pstrLogradouro, " NRO") > 0 Then

                    ' For word markers the position is that of the space before the marker, so as
                    ' a Left length it keeps the street text up to that space. In "RUA A NRO 10
                    ' FUNDOS" the street part "A NRO 10 FUNDOS" gives 2, so the street becomes
                    ' "A", and the full address gives 6, so the number text starts at "NRO 10
                    ' FUNDOS".
                    intPosicaoPrimeiroEspaco = InStr(1, pstrLogradouro, " NRO")
                    intEspacoComplemento = InStr(1, pstrEndereco, " NRO")

                ElseIf InStr(1, pstrLogradouro, " KM") > 0 Then

                    ' " KM" is handled like the number marker, but later only its presence is
                    ' tested; it is not stripped from the number.
                    intPosicaoPrimeiroEspaco = InStr(1, pstrLogradouro, " KM")
                    intEspacoComplemento = InStr(1, pstrEndereco, " KM")

                ElseIf InStr(1, pstrLogradouro, " N ") > 0 Then

                    intPosicaoPrimeiroEspaco = InStr(1, pstrLogradouro, " N ")
                    intEspacoComplemento = InStr(1, pstrEndereco, " N ")

                ElseIf InStr(1, pstrLogradouro, " NÂ°") > 0 Then

                    intPosicaoPrimeiroEspaco = InStr(1, pstrLogradouro, " NÂ°")
                    intEspacoComplemento = InStr(1, pstrEndereco, " NÂ°")

                ElseIf InStr(1, pstrLogradouro, " NÂº") > 0 Then

                    intPosicaoPrimeiroEspaco = InStr(1, pstrLogradouro, " NÂº")
                    intEspacoComplemento = InStr(1, pstrEndereco, " NÂº")

                ElseIf InStr(1, pstrLogradouro, " S/N") > 0 Then

                    ' " S/N" sets a cut position, but an address with no digit in it is never cut,
                    ' so "RUA A S/N" keeps "A S/N" as the street and leaves the number empty.
                    intPosicaoPrimeiroEspaco = InStr(1, pstrLogradouro, " S/N")
                    intEspacoComplemento = InStr(1, pstrEndereco, " S/N")

                ElseIf InStr(1, pstrLogradouro, "-") > 0 Then

                    ' The hyphen works like the comma: one is subtracted so the street stops
                    ' before the hyphen, and the complement flag is set.
                    intPosicaoPrimeiroEspaco = InStr(1, pstrLogradouro, "-") - 1
                    intEspacoComplemento = InStr(1, pstrEndereco, "-")
                    blnTipoComplemento = True

                Else

                    ' Fallback when no marker is present: the first digit in the street text marks
                    ' where the number begins. With no digit at all, both positions stay 0.
                    For intPosicao As Integer = 0 To pstrLogradouro.Length - 1

                        If InStr(1, "0123456789", pstrLogradouro.Substring(intPosicao, 1)) > 0 Then
                            ' 0-based index of the digit less one, used below as the Left length
                            ' of the street text.
                            intPosicaoPrimeiroEspaco = intPosicao - 1
                            ' The same digit is searched again in the full upper-cased address.
                            ' Its 0-based index is the 1-based position of the space before it,
                            ' as the markers above give. In "RUA A 100" that gives 6, so the
                            ' number block below keeps the last 3 characters, "100".
                            intEspacoComplemento = pstrEndereco.ToUpper.IndexOf(pstrLogradouro.Substring(intPosicao, 1))
                            ' Only the first digit matters; later digits belong to the number or
                            ' the complement.
                            Exit For
                        End If

                    Next

                End If

                ' This flag is True when the street text holds any digit 0-9.
                ' Without a digit the street is never cut and no number is split.
                blnTemDigito = False
                ' Scans the digits 0 to 9 one at a time and stops at the first one present
                ' anywhere in the street text.
                For intDigito As Integer = 0 To 9
                    If InStr(1, pstrLogradouro, Convert.ToString(intDigito)) > 0 Then
                        blnTemDigito = True
                        Exit For
                    End If
                Next

                ' The street is cut only when a marker or digit was found past the first character
                ' and the text holds a digit. Either condition failing leaves the street whole and
                ' skips number parsing.
                If intPosicaoPrimeiroEspaco > 0 And blnTemDigito = True Then

                    blnTemNumero = False
                    ' Left with the position found above, trimmed so the space before the marker
                    ' does not remain.
                    pstrLogradouro = Microsoft.VisualBasic.Left(pstrLogradouro, intPosicaoPrimeiroEspaco).Trim()

                End If

                ' The whole address was a single recognised type word, so there is no street or
                ' number left to report.
                If Not String.IsNullOrEmpty(pstrTipoLogradouro) And intEspaco = 0 Then

                    ' Cleared because, with no space, the street had been filled with the whole
                    ' address, the same text as the type.
                    pstrLogradouro = String.Empty
                    blnTemNumero = False

                ElseIf String.IsNullOrEmpty(pstrTipoLogradouro) Then

                    ' When the type is not recognised, the first word is not dropped: the street
                    ' is rebuilt from the full address.
                    blnTemNumero = False

                    If intEspacoComplemento > 0 Then
                        ' Text before the marker, including the first word. For "XYZ B, 12" the
                        ' comma sits at 6, so the street becomes "XYZ B".
                        pstrLogradouro = Microsoft.VisualBasic.Left(pstrEndereco, intEspacoComplemento - 1)
                    Else
                        ' No marker or digit: the whole trimmed address is the street, and the
                        ' number block below leaves the number empty.
                        pstrLogradouro = pstrEndereco
                    End If

                End If

            End If

            ' Entered whenever the street was cut, the type was unrecognised, or the address was
            ' empty.
            If Not blnTemNumero Then

                '' Encontra O Sequencial Do Inicio Do Numero
                If intEspacoComplemento > 0 Then
                    ' Everything after the marker position. For a comma this starts after the
                    ' comma; for word markers it starts at the marker word itself, which is
                    ' stripped later.
                    pstrNumero = Microsoft.VisualBasic.Right(pstrEndereco, pstrEndereco.Length - intEspacoComplemento).Trim()
                End If

                ' A comma inside the number text is preferred; a hyphen is looked for only when
                ' there is no comma.
                intEspacoComplemento1 = InStr(1, pstrNumero, ",")

                ' No comma, so a hyphen serves as the separator between number and complement.
                If Not intEspacoComplemento1 > 0 Then
                    intEspacoComplemento1 = InStr(1, pstrNumero, "-")
                End If

                '' Se Existe Ja Preenche O Primeiro Complemento
                If intEspacoComplemento1 > 0 Then

                    ' Text after the separator becomes the complement; "100-FUNDOS" gives number
                    ' "100" and complement "FUNDOS".
                    If Not pstrNumero.Length = intEspacoComplemento1 Then

                        ' The 1-based separator position used as a 0-based start skips the
                        ' separator itself.
                        pstrComplemento = pstrNumero.Substring(intEspacoComplemento1).Trim()
                        ' Left with the position less one keeps only the characters before the
                        ' separator.
                        pstrNumero = Microsoft.VisualBasic.Left(pstrNumero, intEspacoComplemento1 - 1).Trim()

                    Else

                        ' A separator as the last character is simply dropped: "100-" becomes
                        ' "100".
                        pstrNumero = pstrNumero.Substring(0, pstrNumero.Length - 1)
                        ' Reset so the space-based split below does not run on the shortened
                        ' number.
                        intEspacoComplemento1 = 0

                    End If

                Else

                    ' With no comma or hyphen, the first space becomes the candidate split point.
                    intEspacoComplemento1 = InStr(1, pstrNumero, " ")

                End If

                '' Se Existe Ja Preenche O Complemento
                If intEspacoComplemento1 > 0 And String.IsNullOrEmpty(pstrComplemento) Then

                    ' Splitting needs a second space; number text with a single space, such as
                    ' "100 FUNDOS", is left whole.
                    If Not String.IsNullOrEmpty(pstrNumero) Then

                        ' Search starts after the first space, so this finds the second space or
                        ' returns -1.
                        intTipoComplemento = pstrNumero.IndexOf(" ", intEspacoComplemento1 + 1)

                        If intTipoComplemento > 0 Then

                            ' Decides between cutting at the first space and cutting at the
                            ' second, which keeps a marker together with its number.
                            blnTipoComplemento1 = False

                            ' Unlike the first marker list, "NRO" and "KM" are matched here
                            ' without a leading space.
                            If InStr(1, pstrNumero, "NRO") > 0 Or InStr(1, pstrNumero, "KM") > 0 Or InStr(1, pstrNumero, " N ") > 0 Or InStr(1, pstrNumero, "NÂ°") > 0 Or InStr(1, pstrNumero, "NÂº") > 0 Then
                                ' A marker is present, so the number is the marker plus the
                                ' following word.
                                blnTipoComplemento1 = True
                            End If

                            ' The two branches where blnTipoComplemento1 is False make the same
                            ' cut at the first space, whatever the comma flag says.
                            If blnTipoComplemento = False And blnTipoComplemento1 = False Then

                                ' For "100 APTO 2" the first space is at 4, so the complement
                                ' becomes "APTO 2".
                                pstrComplemento = pstrNumero.Substring(intEspacoComplemento1, pstrNumero.Length - intEspacoComplemento1).Trim()
                                ' Left with the 1-based space position, then trimmed, so the
                                ' number becomes "100".
                                pstrNumero = Microsoft.VisualBasic.Left(pstrNumero, intEspacoComplemento1).Trim()

                            ElseIf blnTipoComplemento = True And blnTipoComplemento1 = False Then

                                pstrComplemento = pstrNumero.Substring(intEspacoComplemento1, pstrNumero.Length - intEspacoComplemento1).Trim()
                                pstrNumero = Microsoft.VisualBasic.Left(pstrNumero, intEspacoComplemento1).Trim()

                            ElseIf blnTipoComplemento = True And blnTipoComplemento1 = True Then

                                ' Cut at the second space: "NRO 10 FUNDOS" gives complement
                                ' "FUNDOS" and keeps "NRO 10" for marker stripping.
                                pstrComplemento = pstrNumero.Substring(intTipoComplemento + 1, pstrNumero.Length - (intTipoComplemento + 1)).Trim()
                                ' Left with the 0-based index of the second space keeps the marker
                                ' and the number, here "NRO 10".
                                pstrNumero = Microsoft.VisualBasic.Left(pstrNumero, intTipoComplemento).Trim()

                            ElseIf blnTipoComplemento = False And blnTipoComplemento1 = True Then

                                ' Same cut at the second space as the comma case, taken when no
                                ' comma or hyphen came before.
                                pstrComplemento = pstrNumero.Substring(intTipoComplemento + 1, pstrNumero.Length - (intTipoComplemento + 1)).Trim()
                                pstrNumero = Microsoft.VisualBasic.Left(pstrNumero, intTipoComplemento).Trim()

                            End If

                            ' Marker words are removed from the number and the result is
                            ' upper-cased; "NRO 10" becomes "10". "KM" is not in this list and
                            ' stays.
                            If Not String.IsNullOrEmpty(pstrNumero) Then

                                ' Upper-casing before each Replace makes the marker removal
                                ' case-insensitive and leaves the number in upper case.
                                pstrNumero = pstrNumero.ToUpper().Replace("NRO", String.Empty)
                                pstrNumero = pstrNumero.ToUpper().Replace(" N ", String.Empty)
                                pstrNumero = pstrNumero.ToUpper().Replace("NÂ°", String.Empty)
                                pstrNumero = pstrNumero.ToUpper().Replace("NÂº", String.Empty)

                                ' Removing a marker leaves a leading space behind, and the trim
                                ' removes it.
                                pstrNumero = pstrNumero.Trim()

                            End If

                            ' Unless the parsed number equals pstrEnderecoNumero, it is also
                            ' appended to the street. With the default empty argument, any number
                            ' reaching this point is appended, so "RUA A NRO 10 FUNDOS" ends with
                            ' street "A 10".
                            If pstrNumero <> pstrEnderecoNumero Then
                                ' Joined with a single space after the street text that was cut
                                ' earlier.
                                pstrLogradouro = pstrLogradouro + " " + pstrNumero
                            End If

                        End If

                    End If

                End If

            End If

        Catch excecao As Exception

            ' Every failure during parsing is rethrown through FormataErro, so callers get the
            ' formatted message and no partial result to rely on.
            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))

        End Try

    End Sub
#End Region

#Region " FormataErro(ByVal Tipo As TipoErro, ByVal Source As Microsoft.VisualBasic.ErrObject, ByVal Excecao As Exception) As String "
    ''' <summary>
    ''' Builds the text used in rethrown exceptions. A message that already begins with the
    ''' "Informações do Erro:" header is passed through unchanged, so an error rethrown through
    ''' several layers keeps the header from the first one. The header lists the exception message,
    ''' the Err source, the declaring type, the method and its line from the exception's own stack
    ''' trace. The imported file name is added when one is set.
    ''' </summary>
    Public Function FormataErro(ByVal penuTipo As EnuTipoErro, ByVal perrError As ErrObject, ByVal pException As Exception) As String Implements IComum.FormataErro
        '*************************************************************************************
        '** Função: FormataErro
        '**
        '** Descrição: Trata as mensagens de erro, 
        '**
        '** Versões: 1.0
        '**
        '** Criação: 03/08/2008
        '** Última modificação: 03/08/2008
        '*************************************************************************************
        Try

            ' The trace of the caught exception, not of this call, so frame 0 is where the error
            ' was thrown.
            Dim objStack As Diagnostics.StackTrace
            Dim strMetodo As String = String.Empty
            ' Line number of the frame where the error was thrown; it reads 0 when no file and
            ' line information is available.
            Dim intLinha As Short
            Dim strErro As String = String.Empty

            ' The literal is exactly 20 characters, the length of the header below without its
            ' trailing space, so already formatted text is recognised. When no XPO data layer is
            ' set, only the plain message is used.
            If Left(pException.Message, 20) = "Informações do Erro:" Or DevExpress.Xpo.XpoDefault.DataLayer Is Nothing Then

                strErro = pException.Message

            Else

                ' The second argument asks for file and line information, which the "- Linha"
                ' entry depends on.
                objStack = New Diagnostics.StackTrace(pException, True)

                ' Frame 0 is the deepest frame of the exception, the place where it was thrown.
                intLinha = objStack.GetFrame(0).GetFileLineNumber()

                ' The Sub or Function label comes only from penuTipo, not from the method itself.
                strMetodo = "Function " & objStack.GetFrame(0).GetMethod().Name & "()"

                If penuTipo = EnuTipoErro.Sub Then
                    strMetodo = "Sub " & objStack.GetFrame(0).GetMethod().Name & "()"
                End If

                ' Each entry sits on its own line after a blank line, and the text begins with the
                ' header that the check above recognises.
                strErro = "Informações do Erro: " & vbCrLf & vbCrLf _
                        & "- Descrição: " & pException.Message & vbCrLf _
                        & "- Camada: " & perrError.Source & vbCrLf _
                        & "- Formulário: " & objStack.GetFrame(0).GetMethod().DeclaringType.Name & vbCrLf _
                        & "- Método: " & strMetodo & vbCrLf _
                        & "- Linha: " & Convert.ToString(intLinha)

                ' The name of the file being imported is shared state set elsewhere; only its
                ' name, not the folder, is shown.
                If Not String.IsNullOrEmpty(SistemaImportacaoInfo.ArquivoImportado) Then
                    strErro = strErro & vbCrLf & "- Arquivo: " & My.Computer.FileSystem.GetName(SistemaImportacaoInfo.ArquivoImportado)
                End If

            End If

            ' Either the plain message or the full header text.
            Return strErro

        Catch excecao As Exception

            ' Only the message of a failure inside the formatting is kept.
            Throw New Exception(excecao.Message)

        End Try

    End Function
#End Region

#Region " CarregaXMLDataSet(ByVal pstrArquivo As String) As DataSet "
    ''' <summary>
    ''' Loads an XML file into a new DataSet. A missing file yields an empty DataSet, and so does
    ''' any failure while reading, since the Catch returns a new empty DataSet instead of throwing;
    ''' callers cannot tell a bad file from an empty one.
    ''' </summary>
    Public Function CarregaXMLDataSet(ByVal pstrArquivo As String) As DataSet Implements IComum.CarregaXMLDataSet
        '*************************************************************************************
        '** Função: CarregaXMLDataSet
        '**
        '** Descrição: Carrega um arquivo XML com duas Camadas em um DataSet
        '**
        '** Versões: 1.0
        '**
        '** Criação: 03/08/2008
        '** Última modificação: 03/08/2008
        '*************************************************************************************    


        Try

            ' Returned as it is when the file does not exist.
            Dim dstLocal As New DataSet()
            Dim objFileStream As FileStream
            Dim objXMLRead As XmlTextReader

            'Se o arquivo existir
            If File.Exists(pstrArquivo) Then

                'Abre o Arquivo XML
                objFileStream = New FileStream(pstrArquivo, FileMode.Open)

                'Cria o leitor do XML
                objXMLRead = New XmlTextReader(objFileStream)

                'Importa Para o Dataset
                If Not objXMLRead.Value = String.Empty Then

                    ' ReadXml infers tables and columns from the document when the DataSet has no
                    ' schema.
                    dstLocal.ReadXml(objXMLRead)

                    ' Closing the reader also closes the file stream it wraps.
                    objXMLRead.Close()

                Else

                    ' The stream is closed first, so the path-based ReadXml below can open the
                    ' same file again.
                    objFileStream.Close()

                    ' Reads the file by path; ReadXml opens and closes its own stream.
                    dstLocal.ReadXml(pstrArquivo)

                End If

            End If

            ' Tables are whatever ReadXml built from the document.
            Return dstLocal

        Catch excessao As Exception

            ' Swallows the error; a malformed or locked file gives an empty DataSet.
            Return New DataSet()

        End Try


    End Function

    ''' <summary>
    ''' Overload that takes either a path or the XML text itself. With pblnArquivoFisico True it
    ''' defers to the path version above; otherwise it parses the string. Empty text or any parse
    ''' failure gives an empty DataSet.
    ''' </summary>
    Public Function CarregaXMLDataSet(ByVal pstrXml As String, pblnArquivoFisico As Boolean) As DataSet Implements IComum.CarregaXMLDataSet
        Try
            Dim dstLocal As New DataSet

            ' The flag alone decides how pstrXml is read; no check is made on its content.
            If pblnArquivoFisico Then
                dstLocal = CarregaXMLDataSet(pstrXml)
            Else
                If Not String.IsNullOrEmpty(pstrXml) Then
                    Dim objXMLRead = New XmlTextReader(New StringReader(pstrXml))
                    ' With no resolver, external entities and DTDs referenced by the text are not
                    ' fetched.
                    objXMLRead.XmlResolver = Nothing
                    ' The reader over the string supplies the document to ReadXml, which infers
                    ' the tables.
                    dstLocal.ReadXml(objXMLRead)
                End If
            End If
            Return dstLocal
        Catch excessao As Exception
            ' Failures are swallowed here as well, returning an empty DataSet.
            Return New DataSet()

        End Try

    End Function
#End Region

#Region " SubstituiCaracteresEspeciais(ByVal pstrProduto As String) As String "
    ''' <summary>
    ''' Replaces typographic characters with plain ones, removes a set of symbols and invisible
    ''' characters, and doubles single quotes and backslashes. Because of the doubling it must run
    ''' only once on a value: a second pass doubles them again. Nothing becomes an empty string.
    ''' </summary>
    Public Function SubstituiCaracteresEspeciais(ByVal pstrProduto As String) As String Implements IComum.SubstituiCaracteresEspeciais
        '*************************************************************************************
        '** Funcao: SubstituiCaracteresEspeciais
        '**
        '** Descricao: Substitui Caracteres Especiais
        '**
        '** Versoes: 1.0 
        '** 
        '**
        '** Criacao: 03/08/2009
        '*************************************************************************************

        Try

            ' Callers never get Nothing back, even for a Nothing input.
            If pstrProduto Is Nothing Then
                pstrProduto = String.Empty
            End If

            If Not String.IsNullOrEmpty(pstrProduto) Then

                ' Curly single quotes become straight quotes here, before the quote-doubling step,
                ' so they end up doubled as well: "’" becomes "''".
                If pstrProduto.IndexOf("‘") >= 0 Then
                    pstrProduto = pstrProduto.Replace("‘", "'")
                End If

                If pstrProduto.IndexOf("’") >= 0 Then
                    pstrProduto = pstrProduto.Replace("’", "'")
                End If

                If pstrProduto.IndexOf("…") >= 0 Then
                    pstrProduto = pstrProduto.Replace("…", "...")
                End If

                If pstrProduto.IndexOf("–") >= 0 Then
                    pstrProduto = pstrProduto.Replace("–", "-")
                End If

                If pstrProduto.IndexOf("œ") >= 0 Then
                    pstrProduto = pstrProduto.Replace("œ", String.Empty)
                End If

                ' The code points 8220 and 8221 become straight double quotes, which the later
                ' double-quote step removes, so in the result they simply disappear.
                If pstrProduto.IndexOf(Convert.ToChar(8220)) >= 0 Then
                    pstrProduto = pstrProduto.Replace(Convert.ToChar(8220), """"c)
                End If

                If pstrProduto.IndexOf(Convert.ToChar(8221)) >= 0 Then
                    pstrProduto = pstrProduto.Replace(Convert.ToChar(8221), """"c)
                End If

                ' Every single quote, original or converted above, becomes two.
                If pstrProduto.IndexOf("'") >= 0 Then
                    pstrProduto = pstrProduto.Replace("'", "''")
                End If

                ' Every backslash becomes two, so a value that is processed twice grows again.
                If pstrProduto.IndexOf("\") >= 0 Then
                    pstrProduto = pstrProduto.Replace("\", "\\")
                End If

                If pstrProduto.IndexOf("—") >= 0 Then
                    pstrProduto = pstrProduto.Replace("—", "-")
                End If

                ' A comma followed by code point 8203 loses the second character; that code point
                ' is removed everywhere further down.
                If pstrProduto.IndexOf("," & ChrW(8203)) >= 0 Then
                    pstrProduto = pstrProduto.Replace("," & ChrW(8203), ",")
                End If

                If pstrProduto.IndexOf("‡") >= 0 Then
                    pstrProduto = pstrProduto.Replace("‡", String.Empty)
                End If

                If pstrProduto.IndexOf("ƒ") >= 0 Then
                    pstrProduto = pstrProduto.Replace("ƒ", String.Empty)
                End If

                If pstrProduto.IndexOf("•") >= 0 Then
                    pstrProduto = pstrProduto.Replace("•", String.Empty)
                End If

                If pstrProduto.IndexOf("‰") >= 0 Then
                    pstrProduto = pstrProduto.Replace("‰", String.Empty)
                End If

                If pstrProduto.IndexOf("Š") >= 0 Then
                    pstrProduto = pstrProduto.Replace("Š", String.Empty)
                End If


                ' The replacement character is removed rather than substituted.
                If pstrProduto.IndexOf("�") >= 0 Then
                    pstrProduto = pstrProduto.Replace("�", String.Empty)
                End If

                ' All straight double quotes are removed, including those produced from code
                ' points 8220 and 8221.
                If pstrProduto.IndexOf(""""c) >= 0 Then
                    pstrProduto = pstrProduto.Replace("""", String.Empty)
                End If

                If pstrProduto.IndexOf(ChrW(8203).ToString()) >= 0 Then
                    pstrProduto = pstrProduto.Replace(ChrW(8203).ToString(), "")
                End If

                If pstrProduto.IndexOf("⁰") >= 0 Then
                    pstrProduto = pstrProduto.Replace("⁰", "º")
                End If

                If pstrProduto.IndexOf("−") >= 0 Then
                    pstrProduto = pstrProduto.Replace("−", "-")
                End If

                If pstrProduto.IndexOf("|") >= 0 Then
                    pstrProduto = pstrProduto.Replace("|", String.Empty)
                End If

                ' Code points 8206 and 8234 carry no visible text and are deleted.
                If pstrProduto.IndexOf(ChrW(8206).ToString()) >= 0 Then
                    pstrProduto = pstrProduto.Replace(ChrW(8206).ToString(), String.Empty)
                End If

                If pstrProduto.IndexOf(ChrW(8234).ToString()) >= 0 Then
                    pstrProduto = pstrProduto.Replace(ChrW(8234).ToString(), String.Empty)
                End If

            End If

            ' The input with every replacement applied, in the order listed above.
            Return pstrProduto

        Catch excecao As Exception

            ' Only the message of a failure is kept.
            Throw New Exception(excecao.Message)

        End Try

    End Function

#End Region

#Region " InverteCompetencia(ByVal pstrCompetencia As String) As String "
    ''' <summary>
    ''' Turns MMYYYY into YYYYMM by moving the last four characters to the front: "052010" becomes
    ''' "201005". CalculaCompetencia relies on the result so that competences compare correctly as
    ''' text.
    ''' </summary>
    Public Function InverteCompetencia(ByVal pstrCompetencia As String) As String Implements IComum.InverteCompetencia
        '*************************************************************************************
        '** Funcao: InverteCompetencia
        '**
        '** Descricao: Inverte o valor da competencia 
        '** Ano + Mes (201005).
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 03/08/2009
        '*******************************************************************************************/
        Try

            ' Right takes the year and Left the month; the input is expected to be six characters.
            Return Right(pstrCompetencia, 4) & Left(pstrCompetencia, 2)

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try
    End Function
#End Region

#Region " DesinverteCompetencia( ByVal pstrCompetencia As String) As String "
    ''' <summary>
    ''' Inverse of InverteCompetencia for six-character text: the last two characters (the month)
    ''' move in front of the first four (the year).
    ''' </summary>
    Public Function DesinverteCompetencia(ByVal pstrCompetencia As String) As String Implements IComum.DesinverteCompetencia
        '*************************************************************************************
        '** Função: DesinverteCompetencia
        '**
        '** Descrição: Deinverte o valor da competencia 
        '** (Mês + Ano) Converte 201005 para 052010.
        '**
        '** Versões: 1.0
        '**
        '** Criação: 01/10/2007
        '** Última modificação: 02/10/2007
        '*******************************************************************************************
        Try

            Return Right(pstrCompetencia, 2) & Left(pstrCompetencia, 4)

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try


    End Function
#End Region

#Region " PrimeiroDiaCompetencia(ByVal pstrCompetencia As String) As DateTime "
    ''' <summary>
    ''' Returns midnight on the first day of an MMYYYY competence.
    ''' </summary>
    Public Function PrimeiroDiaCompetencia(ByVal pstrCompetencia As String) As DateTime Implements IComum.PrimeiroDiaCompetencia
        '*************************************************************************************
        '** Funcao: PrimeiroDiaCompetencia
        '**
        '** Descricao: Retorna O Primeiro Dia Do Mes Da Competencia
        '**      
        '** Versao: 1.0
        '** 
        '** Criacao: 11/02/2014
        '*************************************************************************************
        Try

            ' Builds "01/MM/YYYY"; parsing this day-first text relies on the current culture
            ' reading dates day-first.
            Return DateTime.Parse("01/" & Microsoft.VisualBasic.Left(pstrCompetencia, 2) & "/" & Microsoft.VisualBasic.Right(pstrCompetencia, 4))

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try

    End Function
#End Region

#Region " PrimeiroDiaDoMes() As DateTime "
    ''' <summary>
    ''' Returns midnight on the first day of the current month.
    ''' </summary>
    Public Function PrimeiroDiaDoMes() As DateTime Implements IComum.PrimeiroDiaDoMes
        '*************************************************************************************
        '** Funcao: PrimeiroDiaDoMes
        '**
        '** Descricao: Retorna O Primeiro Dia Do Mes Atual
        '**      
        '** Versao: 1.0
        '** 
        '** Criacao: 11/02/2014
        '*************************************************************************************
        Try

            ' CompleteString pads the month to two digits, "5" to "05", before the text is parsed
            ' with the current culture.
            Return DateTime.Parse("01/" & CompleteString(Convert.ToString(Date.Now.Month), "0", 2) & "/" & Convert.ToString(Date.Now.Year))

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try

    End Function
#End Region

#Region " UltimoDiaCompetencia(ByVal pstrCompetencia As String) As DateTime "
    ''' <summary>
    ''' Returns the last day of an MMYYYY competence, month length and leap years included.
    ''' </summary>
    Public Function UltimoDiaCompetencia(ByVal pstrCompetencia As String) As DateTime Implements IComum.UltimoDiaCompetencia
        '*************************************************************************************
        '** Funcao: UltimoDiaCompetencia
        '**
        '** Descricao: Retorna O Ultimo Dia Do Mes Da Competencia
        '**      
        '** Versao: 1.0
        '** 
        '** Criacao: 22/04/2012
        '** Alteração: 17/02/2014
        '*************************************************************************************
        Try

            ' First day of the month plus one month minus one day: "022012" goes to the first of
            ' March and back one day to 29 February.
            Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, DateTime.Parse("01/" & Microsoft.VisualBasic.Left(pstrCompetencia, 2) & "/" & Microsoft.VisualBasic.Right(pstrCompetencia, 4))))

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try


    End Function
#End Region

#Region " UltimoDiaDoMes() As DateTime "
    ''' <summary>
    ''' Last day of the current month, derived from PrimeiroDiaDoMes.
    ''' </summary>
    Public Function UltimoDiaDoMes() As DateTime Implements IComum.UltimoDiaDoMes
        '*************************************************************************************
        '** Funcao: UltimoDiaDoMes
        '**
        '** Descricao: Retorna O Ultimo Dia Do Mes Atual
        '**      
        '** Versao: 1.0
        '** 
        '** Criacao: 11/02/2014
        '*************************************************************************************
        Try

            ' The subtraction already yields a DateTime; it is passed to DateTime.Parse as text
            ' and read back through the current culture.
            Return DateTime.Parse(Me.PrimeiroDiaDoMes.AddMonths(1) - TimeSpan.FromDays(1))

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try

    End Function
#End Region

#Region " UltimoDiaDoMes(ByVal pData As DateTime) As DateTime "
    ''' <summary>
    ''' Returns the last day of the month of pData by building the first day of the following month
    ''' and going back one day.
    ''' </summary>
    Public Function UltimoDiaDoMes(ByVal pData As DateTime) As DateTime Implements IComum.UltimoDiaDoMes
        '*************************************************************************************
        '** Funcao          : UltimoDiaDoMes
        '**                   
        '** Descricao       : Retorna O Ultimo Dia Do Mes Da Data Informada
        '**                          
        '** Parametro       : pData = Data Para Retornar O Ultimo Dia Do Mes
        '**                                       
        '** Retorno         : Date = Ultimo Dia Do Mês da Data Recebida   
        '**                                       
        '** Criacao         : 12/02/2014
        '*************************************************************************************
        Try

            ' Year of the following month; it differs from pData's year only in December.
            Dim strAno As String = pData.Year.ToString()

            ' The next month of a December date is January of the following year, so the year is
            ' bumped here.
            If pData.Month = 12 Then
                ' For a December date the text becomes "01/01/" plus the following year, and one
                ' day back gives 31 December.
                strAno = pData.AddYears(1).Year.ToString()
            End If

            ' The inner Parse builds the first day of the next month, day-first; the outer Parse
            ' reads the result back as text.
            Return DateTime.Parse(DateTime.Parse("01/" & Me.CompleteString(pData.AddMonths(1).Month.ToString(), "0", 2) & "/" & strAno) - TimeSpan.FromDays(1))

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try


    End Function
#End Region

#Region " CompleteString(ByVal pstrString As String, ByVal pstrTexto As String, ByVal pintCount As Integer) As String "
    ''' <summary>
    ''' Left-pads pstrString to pintCount characters with pstrTexto, and cuts longer input from the
    ''' left: ("5","0",2) gives "05" and ("123","0",2) gives "23". CalculaCompetencia and the date
    ''' helpers use it for two-digit months and four-digit years.
    ''' </summary>
    Public Function CompleteString(ByVal pstrString As String, ByVal pstrTexto As String, ByVal pintCount As Integer) As String Implements IComum.CompleteString
        '*************************************************************************************
        '** Funcao: CompleteString
        '**
        '** Descricao : Completa Uma String Com Caracteres Pre Definidos
        '** 
        '** Versao: 1.0
        '**
        '** Versões:
        '**             - 03/08/2009 - Criação
        '**
        '*************************************************************************************
        Try
            Dim strTmp As String = String.Empty
            Dim intI As Integer

            ' pintCount copies of the filler guarantee enough characters on the left even for an
            ' empty pstrString; a count of 0 or less adds none.
            For intI = 1 To pintCount
                strTmp += pstrTexto
            Next

            ' The value is appended after the filler, so Right keeps its last characters.
            strTmp += pstrString

            ' Rightmost pintCount characters; a count of 0 returns an empty string.
            Return Right(strTmp, pintCount)

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try
    End Function
#End Region

#Region " RetornaCompetenciaData(ByVal pdtaData As Nullable(Of Date)) As String "
    ''' <summary>
    ''' Builds the MMYYYY competence of a date, or an empty string when there is no date.
    ''' CalculaCompetencia compares its output with the target competence.
    ''' </summary>
    Public Function RetornaCompetenciaData(ByVal pdtaData As DateTime?) As String Implements IComum.RetornaCompetenciaData
        '*************************************************************************************
        '** Funcao: RetornaCompetenciaData
        '**
        '** Descricao: Retorna A Competencia A Partir De Uma Data
        '** 
        '** Criacao: 08/12/2011
        '**
        '*************************************************************************************

        Try

            ' Nothing gives an empty string rather than an exception.
            If Not pdtaData.HasValue Then
                Return String.Empty
            End If

            If String.IsNullOrEmpty(Convert.ToString(pdtaData)) Then
                Return String.Empty
            End If

            ' Month padded to two digits, year as it is: a date in May 2010 gives "052010".
            Return Me.CompleteString(Convert.ToString(pdtaData.Value.Month), "0", 2) & Convert.ToString(pdtaData.Value.Year)

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try

    End Function
#End Region

#Region " RetornaExercicio(ByVal pstrDtCompete As String) As Int32 "
    ''' <summary>
    ''' Returns the last four characters of a competence as a number; "052010" gives 2010. Empty or
    ''' Nothing input gives 0.
    ''' </summary>
    Public Function RetornaExercicio(ByVal pstrDtCompete As String) As Int32 Implements IComum.RetornaExercicio
        '*************************************************************************************
        '** Funcao: RetornaExercicio
        '**
        '** Descricao: Retorna O Ano Do Exercicio Recebendo O Periodo
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 28/09/2008
        '*************************************************************************************
        Try
            ' Stays 0 when no competence is given, which RetornaRazaoSocial and RetornaCodigoPlano
            ' receive as their last fallback.
            Dim intExercicio As Int32 = 0

            If Not String.IsNullOrEmpty(pstrDtCompete) Then
                ' The text is converted to an integer implicitly; a non-numeric tail raises an
                ' error, which is rethrown with its message.
                intExercicio = Right(pstrDtCompete, 4)
            End If

            Return intExercicio

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try

    End Function
#End Region

#Region " SemAcento(ByVal pstrTexto As String) As String "
    ''' <summary>
    ''' Replaces a fixed list of Portuguese accented letters, ordinal sign included, with plain
    ''' letters, one Replace per character and case. Letters outside the list pass through
    ''' unchanged. SeparaEndereco uses it on the address and on the type sent to the tabaux lookup.
    ''' </summary>
    Public Function SemAcento(ByVal pstrTexto As String) As String Implements IComum.SemAcento
        '*************************************************************************************
        '** Funcao: SemAcento
        '**
        '** Descricao: Remove Acentuacoes
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 03/08/2008
        '*************************************************************************************
        Try

            ' Nothing is not handled; the first Replace then fails and the error is rethrown with
            ' its message.
            Dim strCampo As String = pstrTexto

            strCampo = strCampo.Replace("á", "a")
            strCampo = strCampo.Replace("Á", "A")
            strCampo = strCampo.Replace("à", "a")
            strCampo = strCampo.Replace("À", "A")
            strCampo = strCampo.Replace("ã", "a")
            strCampo = strCampo.Replace("Ã", "A")
            strCampo = strCampo.Replace("â", "a")
            strCampo = strCampo.Replace("Â", "A")
            strCampo = strCampo.Replace("é", "e")
            strCampo = strCampo.Replace("É", "E")
            strCampo = strCampo.Replace("ê", "e")
            strCampo = strCampo.Replace("Ê", "E")
            strCampo = strCampo.Replace("í", "i")
            strCampo = strCampo.Replace("Í", "I")
            strCampo = strCampo.Replace("ó", "o")
            strCampo = strCampo.Replace("Ó", "O")
            strCampo = strCampo.Replace("õ", "o")
            strCampo = strCampo.Replace("Õ", "O")
            strCampo = strCampo.Replace("ô", "o")
            strCampo = strCampo.Replace("Ô", "O")
            strCampo = strCampo.Replace("ú", "u")
            strCampo = strCampo.Replace("Ú", "U")
            strCampo = strCampo.Replace("ü", "u")
            strCampo = strCampo.Replace("Ü", "U")
            strCampo = strCampo.Replace("º", "o")
            strCampo = strCampo.Replace("ç", "c")
            strCampo = strCampo.Replace("Ç", "C")
            ' An apostrophe after "d" or "D" becomes a space, so the result holds no single quote
            ' from that pattern.
            strCampo = strCampo.Replace("d'", "d ")
            strCampo = strCampo.Replace("D'", "D ")

            ' Upper and lower case are kept; only the marks are removed.
            Return strCampo

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try


    End Function
#End Region

#Region " VerificaVersaoWindows() As String "
    ''' <summary>
    ''' Maps Environment.OSVersion to a label: Platform chooses the family, then Major and Minor
    ''' pick the release. Combinations not listed in an inner Select leave an empty string, and so
    ''' does any platform not handled here.
    ''' </summary>
    Public Function VerificaVersaoWindows() As String Implements IComum.VerificaVersaoWindows
        '*************************************************************************************
        '** Funcao: VerificaVersaoWindows
        '**
        '** Descricao: Verifica a versao do Windows Instalado
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 03/08/2008
        '*************************************************************************************

        Try

            Dim strVersao As String = String.Empty

            ' The outer Select separates the old 16/32-bit families from the NT line.
            Select Case System.Environment.OSVersion.Platform

                Case PlatformID.Win32S

                    strVersao = "Win 3.1"

                Case PlatformID.Win32Windows

                    Select Case System.Environment.OSVersion.Version.Minor

                        Case 0
                            strVersao = "Win95"
                        Case 10
                            strVersao = "Win98"
                        Case 90
                            strVersao = "WinME"
                        Case Else
                            strVersao = "Unknown"

                    End Select

                ' For the NT line the major version decides; 5 and 6 then need the minor version
                ' as well.
                Case PlatformID.Win32NT

                    Select Case System.Environment.OSVersion.Version.Major

                        Case 3

                            strVersao = "NT 3.51"

                        Case 4

                            strVersao = "NT 4.0"

                        Case 5

                            ' A major version of 5 with a minor version other than 0, 1 or 2
                            ' matches no case and returns an empty string.
                            Select Case System.Environment.OSVersion.Version.Minor

                                Case 0
                                    strVersao = "Win2000"
                                Case 1
                                    strVersao = "WinXP"
                                Case 2
                                    strVersao = "Win2003"

                            End Select

                        Case 6

                            Select Case System.Environment.OSVersion.Version.Minor

                                Case 0
                                    strVersao = "Vista/Win2008Server"
                                Case 1
                                    strVersao = "Win7/Win2008Server R2"
                                Case 2
                                    strVersao = "Win8/Win2012Server"
                                Case 3
                                    strVersao = "Win8.1/Win2012Server R2"
                            End Select

                        Case 10
                            strVersao = "Windows 10"
                        Case Else
                            strVersao = "Unknown"

                    End Select

                Case PlatformID.WinCE

                    strVersao = "Win CE"

            End Select

            Return strVersao

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try

    End Function
#End Region

#Region " VerificaSeXmlValido(ByVal pstrCaminho As String) As Boolean "
    ''' <summary>
    ''' Treats a file as XML when, after removing line feeds, its first character is "&lt;". The
    ''' whole file is read for the test. A file that begins with a space or a carriage return is
    ''' reported False, and a missing file raises an error.
    ''' </summary>
    Public Function VerificaSeXmlValido(ByVal pstrCaminho As String) As Boolean Implements IComum.VerificaSeXmlValido
        '*************************************************************************************
        '** Funcao: VerificaSeXmlValido
        '**
        '** Descricao: Retorna se o arquivo é um XML ou não
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 03/08/2008
        '*************************************************************************************
        Try

            Dim blnRetorno As Boolean = False

            ' Only line feeds are removed, so carriage returns and spaces before the first tag
            ' still count as the first character.
            If Left(File.ReadAllText(pstrCaminho).Replace(vbLf, String.Empty), 1) = "<" Then
                blnRetorno = True
            End If

            Return blnRetorno

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try


    End Function
#End Region

#Region " TrazTipoLogradouro(ByVal pstrEndereco As String) As String "
    ''' <summary>
    ''' Maps a street type abbreviation or word to a full type name, such as "av." to "Avenida". The
    ''' input is upper-cased and tested against each rule in order; text that matches no rule comes
    ''' back upper-cased and trimmed. SeparaEndereco feeds it the first word of an address.
    ''' </summary>
    Public Function TrazTipoLogradouro(ByVal pstrEndereco As String) As String Implements IComum.TrazTipoLogradouro
        '*************************************************************************************
        '** Funcao: TrazTipoLogradouro
        '**
        '** Descricao: Traz O Tipo Do Logradouro Conforme Relacionamento 
        '** Do Arquivo Tipo_de_logradouro_lista_dominio.xls Da Receita Federal
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 05/12/2013
        '*************************************************************************************

        Try

            Dim strTipo As String = String.Empty

            ' Nothing or empty input leaves strTipo empty, and the function returns an empty
            ' string.
            If Not String.IsNullOrEmpty(pstrEndereco) Then
                strTipo = pstrEndereco.ToUpper()
            End If

            ' Rules are tested from top to bottom and the first one that matches wins. Each
            ' accepts exact abbreviations, with or without a trailing dot, or a prefix, so "R."
            ' and "RUAS" both give "Rua".
            If strTipo.Trim() = "R" Or strTipo.Trim() = "R." Or Microsoft.VisualBasic.Left(strTipo, 3) = "RUA" Then
                strTipo = "Rua"
            ElseIf strTipo.Trim() = "AV" Or strTipo.Trim() = "AV." Or Microsoft.VisualBasic.Left(strTipo, 7) = "AVENIDA" Or Microsoft.VisualBasic.Left(strTipo, 2).Trim() = "AV" Then
                ' Any word whose first two letters are "AV" maps here, because of the
                ' two-character prefix test.
                strTipo = "Avenida"
            ElseIf strTipo.Trim() = "AL" Or strTipo.Trim() = "AL." Or Microsoft.VisualBasic.Left(strTipo, 7) = "ALAMEDA" Or Microsoft.VisualBasic.Left(strTipo, 3).Trim() = "ALA" Then
                strTipo = "Alameda"
            ElseIf strTipo.Trim() = "Q" Or strTipo.Trim() = "Q." Or Microsoft.VisualBasic.Left(strTipo, 7) = "QUADRA" Then
                strTipo = "Quadra"
            ElseIf strTipo.Trim() = "ROD" Or strTipo.Trim() = "ROD." Or Microsoft.VisualBasic.Left(strTipo, 7) = "RODOVIA" Then
                strTipo = "Rodovia"
            ElseIf strTipo.Trim() = "PCA" Or strTipo.Trim() = "PCA." Or strTipo.Trim() = "PÃ‡A" Or strTipo.Trim() = "PÃ‡A." Or Microsoft.VisualBasic.Left(strTipo, 5) = "PRAÃ‡A" Or Microsoft.VisualBasic.Left(strTipo, 5) = "PRACA" Then
                strTipo = "PraÃ§a"
            ElseIf strTipo.Trim() = "ESTR" Or strTipo.Trim() = "ESTR." Or strTipo.Trim() = "EST" Or strTipo.Trim() = "EST." Or Microsoft.VisualBasic.Left(strTipo, 7) = "ESTRADA" Then
                strTipo = "Estrada"
            ElseIf strTipo.Trim() = "CALC" Or strTipo.Trim() = "CALC." Or strTipo.Trim() = "CALÃ‡" Or strTipo.Trim() = "CALÃ‡." Or Microsoft.VisualBasic.Left(strTipo, 7) = "CALÃ‡ADA" Or Microsoft.VisualBasic.Left(strTipo, 3) = "CAL" Then
                strTipo = "Calçada"
            ElseIf strTipo.Trim() = "MARG" Or strTipo.Trim() = "MARG." Or Microsoft.VisualBasic.Left(strTipo, 8) = "MARGINAL" Or Microsoft.VisualBasic.Left(strTipo, 3) = "MAR" Then
                strTipo = "Marginal"
            ElseIf strTipo.Trim() = "TRAV" Or strTipo.Trim() = "TRAV." Or Microsoft.VisualBasic.Left(strTipo, 8) = "TRAVESSA" Or Microsoft.VisualBasic.Left(strTipo, 3) = "TRA" Then
                strTipo = "Travessa"
            ElseIf strTipo.Trim() = "PQ" Or strTipo.Trim() = "PQ." Or Microsoft.VisualBasic.Left(strTipo, 6) = "PARQUE" Or Microsoft.VisualBasic.Left(strTipo, 3) = "PAR" Then
                strTipo = "Parque"
            End If


            ' Matched names come back in mixed case; SeparaEndereco upper-cases and strips accents
            ' again before its lookup.
            Return strTipo.Trim()

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try


    End Function
#End Region

#Region " VerificaSeColunaExisteDataRow(ByVal pDR() As DataRow, ByVal pstrColuna As String) As Boolean "
    ''' <summary>
    ''' Verifica Se a Coluna Existe Mesmo. Usado Quando o XML é Gerado Com Colunas de 
    ''' Atributos Que Não Podem Ser Verificadas no Datatable, Somente Nos Datarows
    ''' </summary>
    Public Function VerificaSeColunaExisteDataRow(ByVal pDR() As DataRow, ByVal pstrColuna As String) As Boolean Implements IComum.VerificaSeColunaExisteDataRow
        '***********************************************************************************************
        '*  Ultima Modificação   04/03/2021
        '* Versão: 1.0 
        '*
        '* Função: VerificaSeColunaExisteDataRow
        '*
        '* Descrição: Verifica Se a Coluna Existe Mesmo. Usado Quando o XML é Gerado Com Colunas de 
        '* Atributos Que Não Podem Ser Verificadas no Datatable, Somente Nos Datarows
        '*
        '***********************************************************************************************
        Try

            ' Stays False unless a column name equals pstrColuna exactly.
            Dim blnRetorno As Boolean = False

            ' The rows are copied into a new table so the columns of their shared table can be
            ' listed. An empty array makes CopyToDataTable throw, and that error is rethrown with
            ' its message.
            Dim dtb As DataTable = pDR.CopyToDataTable

            ' Stops at the first column whose name matches.
            For Each dtc As DataColumn In dtb.Columns
                If dtc.ColumnName = pstrColuna Then
                    blnRetorno = True
                    Exit For
                End If
            Next

            Return blnRetorno

        Catch excecao As Exception
            Throw New Exception(excecao.Message)
        End Try

    End Function
#End Region

#Region " LeArquivo(ByVal pstrArquivo As String) As String e RetornaMascaraCnpjCpf(ByVal pstrCnpjCpf As String) As String "
    ''' <summary>
    ''' Reads a text file whole and returns its content, or an empty string when the file does not
    ''' exist. Read errors are rethrown with their message.
    ''' </summary>
    Public Function LeArquivo(ByVal pstrArquivo As String) As String Implements IComum.LeArquivo

        '*************************************************************************************
        '** Funcao: LeArquivo
        '**
        '** Descricao: Leitura Do Arquivo
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 03/08/2008
        '*************************************************************************************
        Dim objArquivo As StreamReader
        ' Stays empty when the file does not exist.
        Dim strArquivo As String = String.Empty

        Try

            ' A missing file is not an error; the empty string comes back instead.
            If File.Exists(pstrArquivo) Then

                ' StreamReader detects the encoding from a byte order mark and defaults to UTF-8.
                objArquivo = New StreamReader(pstrArquivo)
                strArquivo = objArquivo.ReadToEnd()
                objArquivo.Close()

            End If

            Return strArquivo

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try

    End Function

    ''' <summary>
    ''' Adds CPF or CNPJ punctuation depending on length alone: 11 characters give "123.456.789-01"
    ''' for "12345678901", 14 give the 2.3.3/4-2 pattern. Any other length returns an empty string,
    ''' and the characters are not checked to be digits.
    ''' </summary>
    Public Function RetornaMascaraCnpjCpf(ByVal pstrCnpjCpf As String) As String Implements IComum.RetornaMascaraCnpjCpf

        '*************************************************************************************
        '** Função: RetornaMascaraCnpjCpf
        '**
        '** Descrição: Retorna A Mascara De Cnpj Ou CPF De Acordo Com O Tamanho Do Numero
        '**
        '** Criação: 23/03/2015
        '*************************************************************************************

        Try

            ' Returned when the length is neither 11 nor 14.
            Dim strRetorno As String = String.Empty

            ' Expects the bare digits; already punctuated input has a different length and gets no
            ' mask.
            If pstrCnpjCpf.Length = 11 Then 'é cpf

                strRetorno = pstrCnpjCpf.Substring(0, 3) & "." & pstrCnpjCpf.Substring(3, 3) & "." & pstrCnpjCpf.Substring(6, 3) & "-" & Microsoft.VisualBasic.Right(pstrCnpjCpf, 2)

            ElseIf pstrCnpjCpf.Length = 14 Then 'é cnpj

                ' Groups of 2, 3, 3 and 4 separated by ".", "." and "/", then "-" before the last
                ' two characters.
                strRetorno = pstrCnpjCpf.Substring(0, 2) & "." & pstrCnpjCpf.Substring(2, 3) & "." & pstrCnpjCpf.Substring(5, 3) & "/" & pstrCnpjCpf.Substring(8, 4) & "-" & Microsoft.VisualBasic.Right(pstrCnpjCpf, 2)

            End If

            Return strRetorno

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try


    End Function
#End Region

#Region " ToUI( ByVal penuTipo As TipoSQL, ByVal pobjConteudo As Object ) As Object "
    ''' <summary>
    ''' Converts a value for display according to an EnuTipoSQL type: text, decimal, 64-bit integer
    ''' or Boolean. Nothing or empty input becomes 0 or False. A type not handled here returns a
    ''' plain Object. Conversion failures are rethrown through FormataErro.
    ''' </summary>
    Public Function ToUI(ByVal penuTipo As EnuTipoSQL, ByVal pobjConteudo As Object) As Object Implements IComum.ToUI
        '*************************************************************************************
        '** Funcao: ToUI
        '**
        '** Descricao: Formata O Conteudo No Visual
        '**
        '** Versao: 1.0
        '**
        '** Criação : 29/08/2018
        '*************************************************************************************
        Try

            ' Returned as it is when penuTipo matches none of the branches below.
            Dim objRetorno As Object = New Object()

            ' Convert.ToString turns Nothing into an empty string.
            If penuTipo = EnuTipoSQL.varchar Then

                objRetorno = Convert.ToString(pobjConteudo)

            ElseIf penuTipo = EnuTipoSQL.numeric Then

                ' Both Nothing and empty text become 0 before the conversion.
                If pobjConteudo Is Nothing Then
                    pobjConteudo = 0
                ElseIf String.IsNullOrEmpty(pobjConteudo) Then
                    pobjConteudo = 0
                End If

                ' Text is parsed with the current culture's decimal separator.
                objRetorno = Convert.ToDecimal(pobjConteudo)

            ElseIf penuTipo = EnuTipoSQL.integer Then

                If pobjConteudo Is Nothing Then
                    pobjConteudo = 0
                ElseIf String.IsNullOrEmpty(pobjConteudo) Then
                    pobjConteudo = 0
                End If

                ' Fractions are rounded by Convert.ToInt64, not cut off.
                objRetorno = Convert.ToInt64(pobjConteudo)


            ElseIf penuTipo = EnuTipoSQL.boolean Then

                If pobjConteudo Is Nothing Then
                    pobjConteudo = False
                ElseIf String.IsNullOrEmpty(pobjConteudo) Then
                    pobjConteudo = False
                Else

                    ' Only "0" and "FALSE", in any case, give False; any other non-empty value,
                    ' "N" included, gives True.
                    If Convert.ToString(pobjConteudo) = "0" Or Convert.ToString(pobjConteudo).ToUpper = "FALSE" Then
                        pobjConteudo = False
                    Else
                        pobjConteudo = True
                    End If

                End If

                ' By now the value is already a Boolean, so the conversion cannot fail.
                objRetorno = Convert.ToBoolean(pobjConteudo)

            End If

            Return objRetorno

        Catch excecao As Exception

            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))

        End Try
    End Function
#End Region

#Region " RetornaSoNumero(ByVal pstrTexto As String) As String "
    ''' <summary>
    ''' Keeps only the characters 0 to 9: "12.345-6" becomes "123456". An empty string comes back as
    ''' it is; Nothing raises an error that is rethrown with its message.
    ''' </summary>
    Public Function RetornaSoNumero(ByVal pstrTexto As String) As String Implements IComum.RetornaSoNumero
        '*************************************************************************************
        '** Funcao: RetornaSoNumero
        '**
        '** Descricao: Retorna Somente Numeros
        '** 
        '** Criacao: 30/11/2010
        '*************************************************************************************
        Try
            ' Starts from the full text and removes unwanted characters from this copy while the
            ' loop walks the original.
            Dim strRetorno As String = pstrTexto

            ' Empty text skips the loop and is returned unchanged.
            If pstrTexto.Length > 0 Then

                For i As Int32 = 0 To pstrTexto.Length - 1
                    ' Asc codes 48 to 57 are the digits 0 to 9; every other character is removed.
                    If Not (Asc(pstrTexto.Substring(i, 1)) >= 48 And Asc(pstrTexto.Substring(i, 1)) <= 57) Then
                        ' Replace removes every occurrence of that character at once; later
                        ' repeats of it find nothing left to remove.
                        strRetorno = strRetorno.Replace(pstrTexto.Substring(i, 1), String.Empty)
                    End If
                Next

            End If

            Return strRetorno
        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try


    End Function
#End Region

#Region " FormataData(ByVal pstrData As String) As String "
    ''' <summary>
    ''' Inserts separators into a compact date: 8 characters give "1234/56/78" for "12345678", 14
    ''' characters also add the time, giving "1234/56/78 90:12:34". Any other length, empty or
    ''' Nothing returns an empty string.
    ''' </summary>
    Public Function FormataData(ByVal pstrData As String) As String Implements IComum.FormataData
        '*************************************************************************************
        '** Funcao: FormataData
        '**
        '** Descricao: Formata Uma Data AAAAMMDD Ou AAAAMMDDHHMMSS Com Separadores
        '** 
        '** Criacao: 30/11/2010
        '*************************************************************************************
        Dim strRetorno As String = String.Empty
        Try

            ' Nothing and empty text skip straight to the empty result.
            If Not String.IsNullOrEmpty(pstrData) Then

                ' No check is made that the characters are digits; only the length is tested.
                If pstrData.Length = 8 Then
                    strRetorno = pstrData.Insert(4, "/").Insert(7, "/")
                ElseIf pstrData.Length = 14 Then
                    ' Each Insert position counts the separators already added: 4, 7, 10, 13 and
                    ' 16.
                    strRetorno = pstrData.Insert(4, "/").Insert(7, "/").Insert(10, " ").Insert(13, ":").Insert(16, ":")
                End If

            End If

            Return strRetorno
        Catch excecao As Exception

            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))

        End Try
    End Function
#End Region

#Region " CalculaCompetencia(ByVal pstrCompetencia As String, ByVal pintQuantidade As Integer) As String "
    ''' <summary>
    ''' Moves an MMYYYY competence forward or back by pintQuantidade months, one month per loop step
    ''' with year wrap. "112010" plus 3 gives "022011"; "012010" minus 1 gives "122009". Zero
    ''' returns the same competence, re-padded.
    ''' </summary>
    Public Function CalculaCompetencia(ByVal pstrCompetencia As String, ByVal pintQuantidade As Integer) As String Implements IComum.CalculaCompetencia
        '*************************************************************************************
        '** Funcao: CalculaCompetencia
        '**
        '** Descricao: Calcula A Competencia Informando Qauntos Meses A Mais Ou A Menos
        '** 
        '** Criacao: 06/04/2012
        '*************************************************************************************
        Try

            ' Month from the first two characters and year from the last four; non-numeric text
            ' raises an error rethrown through FormataErro.
            Dim intMes As Int16 = Convert.ToInt16(Microsoft.VisualBasic.Left(pstrCompetencia, 2))
            Dim intAno As Int16 = Convert.ToInt16(Microsoft.VisualBasic.Right(pstrCompetencia, 4))

            If pintQuantidade > 0 Then

                ' One step per month; December rolls over to January of the next year.
                For i As Integer = 1 To pintQuantidade
                    intMes = intMes + 1

                    If intMes > 12 Then
                        intMes = 1
                        intAno = intAno + 1
                    End If

                Next

            ElseIf pintQuantidade < 0 Then

                ' Runs from pintQuantidade up to -1, so exactly as many times as the number of
                ' months to go back.
                For i As Integer = pintQuantidade To -1

                    intMes = intMes - 1

                    If intMes < 1 Then
                        intMes = 12
                        intAno = intAno - 1
                    End If

                Next

            End If

            ' Month padded to two digits and year to four, which gives MMYYYY again.
            Return Me.CompleteString(intMes, "0", 2) & Me.CompleteString(intAno, "0", 4)

        Catch excecao As Exception

            Throw New Exception(FormataErro(EnuTipoErro.Funcao, Err, excecao))

        End Try
    End Function

    ''' <summary>
    ''' Counts the months from one MMYYYY competence to another, negative when the end comes first.
    ''' It compares the two as YYYYMM text, then steps month by month from the start until
    ''' RetornaCompetenciaData matches the end. Equal competences, or a gap beyond 100 months,
    ''' return 0.
    ''' </summary>
    Public Function CalculaCompetencia(ByVal pstrCompetenciaIni As String, ByVal pstrCompetenciaFim As String) As Short Implements IComum.CalculaCompetencia
        '*************************************************************************************
        '** Funcao: CalculaCompetencia
        '**
        '** Descricao: Calcula Quantos Meses De Diferença Tem Entre Duas Competencias
        '** 
        '** Criacao: 27/12/2013
        '** Alteração: 04/04/2016
        '*************************************************************************************
        Try

            Dim shtQuantidade As Short = 0

            ' YYYYMM text orders like the period itself, so a plain string comparison decides the
            ' direction.
            If Me.InverteCompetencia(pstrCompetenciaIni) < Me.InverteCompetencia(pstrCompetenciaFim) Then

                ' At most 100 months are tried; beyond that the loop ends without a match and 0 is
                ' returned.
                For i As Int32 = 1 To 100

                    ' Months are added to the last day of the start month; DateAdd keeps the
                    ' result inside the target month. From "112010", i = 3 lands in February 2011,
                    ' which matches "022011".
                    Dim dtaCompetencia As DateTime = DateAdd(DateInterval.Month, i, Me.UltimoDiaCompetencia(pstrCompetenciaIni))

                    ' The target must be in the same MMYYYY form that RetornaCompetenciaData
                    ' produces, or no step ever matches.
                    If pstrCompetenciaFim = Me.RetornaCompetenciaData(dtaCompetencia) Then
                        shtQuantidade = i
                        Exit For
                    End If

                Next

            ElseIf Me.InverteCompetencia(pstrCompetenciaIni) > Me.InverteCompetencia(pstrCompetenciaFim) Then

                ' Mirror of the forward search, stepping back at most 100 months.
                For i As Int32 = -1 To -100 Step -1

                    Dim dtaCompetencia As DateTime = DateAdd(DateInterval.Month, i, Me.UltimoDiaCompetencia(pstrCompetenciaIni))

                    If pstrCompetenciaFim = Me.RetornaCompetenciaData(dtaCompetencia) Then
                        shtQuantidade = i
                        Exit For
                    End If

                Next

            End If

            ' Signed count of months; 0 means equal competences or no match within 100 months.
            Return shtQuantidade

        Catch excecao As Exception

            Throw New Exception(FormataErro(EnuTipoErro.Funcao, Err, excecao))

        End Try
    End Function
#End Region

#Region "AtualizaSplashScreen(pstrMensagemAcima As String, pstrMensagemAbaixo As String)"
    ''' <summary>
    ''' Shows two lines in the DevExpress wait form through SplashScreenManager.Default:
    ''' pstrMensagemAcima above pstrMensagemAbaixo. A second line that names an existing file is
    ''' shortened to the file name. Errors are rethrown through FormataErro.
    ''' </summary>
    Public Sub AtualizaSplashScreen(pstrMensagemAcima As String, pstrMensagemAbaixo As String) Implements IComum.AtualizaSplashScreen
        '*************************************************************************************
        '** Funcao: AtualizaSplashScreen
        '**
        '** Descricao: Atualiza A Descricao Da Tela De Espera
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 11/09/2022 
        '*************************************************************************************
        Try

            ' Only an existing path is shortened; any other text is shown as it is.
            If My.Computer.FileSystem.FileExists(pstrMensagemAbaixo) Then
                pstrMensagemAbaixo = My.Computer.FileSystem.GetName(pstrMensagemAbaixo)
            End If

            ' Both lines go into one description, separated by a line break.
            SplashScreenManager.Default.SetWaitFormDescription(pstrMensagemAcima & vbCrLf & pstrMensagemAbaixo)

        Catch excecao As Exception

            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))

        End Try


    End Sub
#End Region

#Region "RetornaXmlString(pXML as String) As String"
    ''' <summary>
    ''' Returns the whole text of a file, or an empty string when it does not exist. Read errors are
    ''' not caught here and reach the caller unchanged.
    ''' </summary>
    Public Function RetornaXmlString(pXML As String) As String Implements IComum.RetornaXmlString

        Dim strRetorno As String = String.Empty

        ' A missing file gives an empty string, not an error.
        If File.Exists(pXML) Then

            Using drArquivo As StreamReader = New StreamReader(pXML)
                strRetorno = drArquivo.ReadToEnd()
                drArquivo.Close()
            End Using

        End If

        Return strRetorno

    End Function
#End Region

#Region "ExluiPastas(pstrPasta As String)"
    ''' <summary>
    ''' Deletes a folder with all of its files and subfolders; a folder that does not exist is
    ''' ignored. Errors reach the caller unchanged.
    ''' </summary>
    Public Sub ExluiPastas(pstrPasta As String) Implements IComum.ExluiPastas

        ' DirectoryInfo does not touch the disk until Exists or Delete is called.
        Dim di = New DirectoryInfo(pstrPasta)

        If di.Exists Then
            ' True makes the delete recursive; without it a non-empty folder could not be removed.
            di.Delete(True)
        End If

    End Sub
#End Region

#Region "ToMask(penuMascara As EnuMascara, pobjConteudo As Object) As String"
    ''' <summary>
    ''' Formats a value for display according to an EnuMascara. Nothing or empty input always gives
    ''' an empty string. Most masks first strip their separators to test the length and then insert
    ''' their own; lengths they do not expect are returned stripped or unchanged. Conversion
    ''' failures are rethrown with their message.
    ''' </summary>
    Public Function ToMask(penuMascara As EnuMascara, pobjConteudo As Object) As String Implements IComum.ToMask

        ' The result starts empty, which is what unknown masks and empty input return.
        Try

            ' Declara As Variáveis
            Dim strConteudoFormatado As String = String.Empty

            ' Verifica Se O Conteudo Do Dado Não é Nulo
            If Not pobjConteudo Is Nothing Then

                ' Verifica Se A Variável Não Está Com Conteúdo Vazio
                If Not String.IsNullOrEmpty(Convert.ToString(pobjConteudo)) Then

                    ' CPF/CNPJ: dots, hyphens and slashes are removed first, so both raw and
                    ' punctuated input are accepted.
                    If penuMascara = EnuMascara.CPFCNPJ Then

                        ' The stripped text is what is returned when the length is not 8, 11 or
                        ' 14.
                        strConteudoFormatado = Convert.ToString(pobjConteudo).Replace(".", String.Empty).Replace("-", String.Empty).Replace("/", String.Empty)

                        ' Eight digits get only the two dots: "12345678" becomes "12.345.678".
                        If strConteudoFormatado.Length = 8 Then
                            strConteudoFormatado = strConteudoFormatado.Insert(2, ".").Insert(6, ".")
                        ElseIf strConteudoFormatado.Length = 11 Then
                            strConteudoFormatado = strConteudoFormatado.Insert(3, ".").Insert(7, ".").Insert(11, "-")
                        ElseIf strConteudoFormatado.Length = 14 Then
                            ' Positions count the characters already inserted: "12345678000195"
                            ' becomes "12.345.678/0001-95".
                            strConteudoFormatado = strConteudoFormatado.Insert(2, ".").Insert(6, ".").Insert(10, "/").Insert(15, "-")
                        End If

                    ElseIf penuMascara = EnuMascara.CBO Then

                        ' Dots are removed only to test the length.
                        strConteudoFormatado = Convert.ToString(pobjConteudo).Replace(".", String.Empty)

                        If strConteudoFormatado.Length = 6 Then
                            ' A six-character value gets a dot after its second character:
                            ' "123456" becomes "12.3456".
                            strConteudoFormatado = Convert.ToString(pobjConteudo).Insert(2, ".")
                        End If

                    ElseIf penuMascara = EnuMascara.Competencia Then

                        ' Hyphens and slashes are removed, so "05/2010" and "2010-05" both reduce
                        ' to six characters.
                        strConteudoFormatado = Convert.ToString(pobjConteudo).Replace("-", String.Empty).Replace("/", String.Empty)

                        If strConteudoFormatado.Length = 6 Then
                            ' A first four characters above 1900 are read as a year, so YYYYMM is
                            ' reordered to MMYYYY first: "201005" becomes "05/2010". "052010"
                            ' starts with 0520 and only gets the slash.
                            If Convert.ToInt16(Microsoft.VisualBasic.Left(strConteudoFormatado, 4)) > 1900 Then
                                strConteudoFormatado = Me.DesinverteCompetencia(strConteudoFormatado).Insert(2, "/")
                            Else
                                strConteudoFormatado = strConteudoFormatado.Insert(2, "/")
                            End If

                        End If

                    ElseIf penuMascara = EnuMascara.StringInt Then

                        ' The "#,#" pattern adds group separators and shows no digit for zero, so
                        ' a zero value formats to an empty string.
                        strConteudoFormatado = Convert.ToInt32(Convert.ToString(pobjConteudo)).ToString("#,#")

                    ElseIf penuMascara = EnuMascara.BooleanString Then

                        ' Anything not in the accepted list shows as "Não".
                        strConteudoFormatado = "Não"

                        ' "sim", "s", "1" and "-1" are accepted in any case; "-1" is what VB True
                        ' converts to.
                        If Convert.ToString(pobjConteudo).ToLower = "sim" Or Convert.ToString(pobjConteudo).ToLower = "s" Or Convert.ToString(pobjConteudo).ToLower = "1" Or Convert.ToString(pobjConteudo).ToLower = "-1" Then
                            strConteudoFormatado = "Sim"
                        End If

                    ElseIf penuMascara = EnuMascara.Moeda Then

                        ' Two decimals with group separators in the current culture; the value is
                        ' parsed from text first.
                        strConteudoFormatado = Convert.ToDecimal(Convert.ToString(pobjConteudo)).ToString("#,#0.00")

                    ElseIf penuMascara = EnuMascara.MoedaDinheiro Then

                        ' Same number format with a literal currency prefix.
                        strConteudoFormatado = Convert.ToDecimal(Convert.ToString(pobjConteudo)).ToString("R$ #,#0.00")

                    ElseIf penuMascara = EnuMascara.Aliquota Then

                        ' Same number format with a percent sign appended to the text, so the
                        ' value is not multiplied.
                        strConteudoFormatado = Convert.ToDecimal(Convert.ToString(pobjConteudo)).ToString("#,#0.00") & "%"

                    ElseIf penuMascara = EnuMascara.NumeroNCM Then

                        ' Dots are removed only to test the length.
                        strConteudoFormatado = Convert.ToString(pobjConteudo).Replace(".", String.Empty)

                        If strConteudoFormatado.Length = 4 Then
                            ' A four-character value gets a dot after its first character: "8471"
                            ' becomes "8.471".
                            strConteudoFormatado = Convert.ToString(pobjConteudo).Insert(1, ".")
                        End If

                    ElseIf penuMascara = EnuMascara.Percentual Then

                        ' The "%" inside the pattern multiplies by 100, unlike Aliquota: 0.125
                        ' shows as 12.50 %.
                        strConteudoFormatado = Convert.ToDecimal(Convert.ToString(pobjConteudo)).ToString("#,#0.00 %")

                    ElseIf penuMascara = EnuMascara.CondicaoPagamento Then

                        ' Codes other than 1, 2 and 9 show as "Nenhuma".
                        strConteudoFormatado = "Nenhuma"

                        If Convert.ToString(pobjConteudo) = "1" Then
                            strConteudoFormatado = "À Vista"
                        ElseIf Convert.ToString(pobjConteudo) = "2" Then
                            strConteudoFormatado = "A Prazo"
                        ElseIf Convert.ToString(pobjConteudo) = "9" Then
                            strConteudoFormatado = "Outros"
                        End If

                    ElseIf penuMascara = EnuMascara.IdentificadorPais Then

                        ' A hyphen goes after the fifth character; shorter input raises an error
                        ' that is rethrown with its message.
                        strConteudoFormatado = Convert.ToString(pobjConteudo).Insert(5, "-")

                    ElseIf penuMascara = EnuMascara.TelefoneCelular Then

                        ' Parentheses, hyphens and spaces are removed only to count the digits;
                        ' the separators are then inserted into the original text.
                        strConteudoFormatado = pobjConteudo.ToString().Replace("(", String.Empty).Replace(")", String.Empty).Replace("-", String.Empty).Replace(" ", String.Empty)

                        ' Eight digits: "12345678" becomes "1234-5678".
                        If strConteudoFormatado.Length = 8 Then
                            strConteudoFormatado = pobjConteudo.ToString().Insert(4, "-")
                        ElseIf strConteudoFormatado.Length = 9 Then
                            strConteudoFormatado = pobjConteudo.ToString().Insert(5, "-")
                        ElseIf strConteudoFormatado.Length = 10 Then
                            ' Ten digits get a space after the area code: "1123456789" becomes "11
                            ' 2345-6789".
                            strConteudoFormatado = pobjConteudo.ToString().Insert(2, " ").Insert(7, "-")
                        ElseIf strConteudoFormatado.Length = 11 Then
                            ' Eleven digits put the hyphen one place later: "11912345678" becomes
                            ' "11 91234-5678".
                            strConteudoFormatado = pobjConteudo.ToString().Insert(2, " ").Insert(8, "-")
                        End If

                    ElseIf penuMascara = EnuMascara.NumeroCNH Then

                        ' Hyphens and slashes are removed before the length test.
                        strConteudoFormatado = pobjConteudo.ToString().Replace("-", String.Empty).Replace("/", String.Empty)

                        ' Anything after the first space is dropped; a space in the first position
                        ' is not treated as a cut point.
                        If strConteudoFormatado.IndexOf(" ") > 0 Then
                            strConteudoFormatado = strConteudoFormatado.Substring(0, strConteudoFormatado.IndexOf(" ")).Trim
                        End If

                        ' Six or eight characters get slashes after the second and fourth:
                        ' "123456" becomes "12/34/56", "12345678" becomes "12/34/5678".
                        If strConteudoFormatado.Length = 6 Or strConteudoFormatado.Length = 8 Then
                            strConteudoFormatado = strConteudoFormatado.Insert(2, "/").Insert(5, "/")
                        End If

                    End If

                End If

            End If

            ' Retorna O Campo 
            Return strConteudoFormatado

        Catch excecao As Exception

            ' Only the message is kept, for example from a failed decimal conversion.
            Throw New Exception(excecao.Message)

        End Try
    End Function
#End Region

#Region "VerificaSeCfopDevolucao(pstrCfop As String) As Boolean"
    ''' <summary>
    ''' Returns True when the operation flag for the given CFOP in naturezasnew is not 0; a null
    ''' flag is read as 0 by the query.
    ''' </summary>
    Public Function VerificaSeCfopDevolucao(pstrCfop As String) As Boolean Implements IComum.VerificaSeCfopDevolucao
        '*************************************************************************************
        '** Funcao: VerificaSeCfopDevolucao
        '**
        '** Descricao: Verifica Se Cfop é Devolucao
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 30/06/2014
        '*************************************************************************************
        Dim blnRetorno As Boolean = False

        Try

            ' The CFOP is quoted by ToSQL as text; the query result is compared with 0, so any
            ' non-zero flag counts.
            If Me.objDataBase.QuerySimples("select coalesce(n.operacaodevolucao,0) from naturezasnew n where n.natureza = " & Me.objDataBase.ToSQL(EnuTipoSQL.varchar, pstrCfop)) <> 0 Then
                blnRetorno = True
            End If

            Return blnRetorno

        Catch excecao As Exception

            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))

        End Try
    End Function
#End Region

#Region "RetornaTipoLancamento(pTipoLancamento As String) As String"
    ''' <summary>
    ''' Maps the entry type to a display label, "Nenhum" for values not listed.
    ''' </summary>
    Public Function RetornaTipoLancamento(pTipoLancamento As EnuTipoLancamento) As String Implements IComum.RetornaTipoLancamento

        Dim strRetorno As String = "Nenhum"

        If pTipoLancamento = EnuTipoLancamento.Entrada Then
            strRetorno = "Entrada"
        ElseIf pTipoLancamento = EnuTipoLancamento.Saida Then
            strRetorno = "Saída"
        ElseIf pTipoLancamento = EnuTipoLancamento.ServicosPrestados Then
            strRetorno = "Serviços Prestados"
        ElseIf pTipoLancamento = EnuTipoLancamento.ServicosTomados Then
            strRetorno = "Serviços Tomados"
        ElseIf pTipoLancamento = EnuTipoLancamento.Produtos Then
            strRetorno = "Produtos"
        End If

        Return strRetorno

    End Function
#End Region

#Region "RetornaTabelaLancamento(pTipoLancamento As String) As String"
    ''' <summary>
    ''' Returns the table that holds entries of the given type. The table depends on
    ''' FiltroInfo.Sistema, compared in lower case: each type has its own table in one system, all
    ''' types share one table in the other, and any other system, or a type not listed, gives
    ''' "Nenhum".
    ''' </summary>
    Public Function RetornaTabelaLancamento(pTipoLancamento As EnuTipoLancamento) As String Implements IComum.RetornaTabelaLancamento

        Dim strRetorno As String = "Nenhum"

        ' The system name is shared state set elsewhere, so the same call can return different
        ' tables depending on which system is running.
        If FiltroInfo.Sistema.ToLower() = "escritafiscal" Then

            If pTipoLancamento = EnuTipoLancamento.Entrada Then
                strRetorno = "entradas"
            ElseIf pTipoLancamento = EnuTipoLancamento.Saida Then
                strRetorno = "saidas"
            ElseIf pTipoLancamento = EnuTipoLancamento.ServicosPrestados Then
                strRetorno = "servicosprestados"
            ElseIf pTipoLancamento = EnuTipoLancamento.ServicosTomados Then
                strRetorno = "servicostomados"
            ElseIf pTipoLancamento = EnuTipoLancamento.Produtos Then
                strRetorno = "produtos"
            End If

        ElseIf FiltroInfo.Sistema.ToLower() = "contabil" Then

            ' Every entry type uses the same table in this system.
            strRetorno = "lancamentos"

        End If

        Return strRetorno

    End Function
#End Region

#Region "CriaDiretorioImagens()"
    ''' <summary>
    ''' Creates the images folder next to the working directory, plus a subfolder named after the
    ''' current database. RetornaDiretorioImagens returns the same path, so this should run before
    ''' files are saved there.
    ''' </summary>
    Public Sub CriaDiretorioImagens() Implements IComum.CriaDiretorioImagens
        '*************************************************************************************
        '** Funcao: CriaDiretorioImagens
        '**
        '** Descricao: Cria O Diretorio No Relatorio
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 29/06/2016
        '*************************************************************************************

        Dim diretorio As DirectoryInfo

        ' The last segment of the full working directory is replaced by "Imagens\", so a working
        ' directory of C:\App\bin gives C:\App\Imagens\.
        Dim strCaminho As String = Path.GetFullPath(My.Computer.FileSystem.CurrentDirectory).Replace(Path.GetFullPath(My.Computer.FileSystem.CurrentDirectory).Split("\"c)(Path.GetFullPath(My.Computer.FileSystem.CurrentDirectory).Split("\"c).Count - 1), "Imagens\")
        ' The images folder comes first, then the per-database subfolder beneath it.
        diretorio = New DirectoryInfo(strCaminho)

        If Not diretorio.Exists Then
            diretorio.Create()
        End If

        ' The subfolder name comes from DataBaseInfo.BancoDados, so each database keeps its own
        ' images.
        diretorio = New DirectoryInfo(strCaminho & DataBase.Modelo.DataBaseInfo.BancoDados)

        If Not diretorio.Exists Then
            diretorio.Create()
        End If

    End Sub

#End Region

#Region "RetornaDiretorioImagens() As String"
    ''' <summary>
    ''' Builds the same images path as CriaDiretorioImagens, with the database name appended, but
    ''' creates nothing, so the folder may not exist yet.
    ''' </summary>
    Public Function RetornaDiretorioImagens() As String Implements IComum.RetornaDiretorioImagens
        '*************************************************************************************
        '** Funcao: RetornaDiretorioImagens
        '**
        '** Descricao: Retorna O Diretorio Da Imagem 
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 27/07/2010
        '*************************************************************************************
        Return Path.GetFullPath(My.Computer.FileSystem.CurrentDirectory).Replace(Path.GetFullPath(My.Computer.FileSystem.CurrentDirectory).Split("\"c)(Path.GetFullPath(My.Computer.FileSystem.CurrentDirectory).Split("\"c).Count - 1), "Imagens\") & DataBase.Modelo.DataBaseInfo.BancoDados
    End Function
#End Region

#Region "RetornaDiretorioInstalacao() As String"
    ''' <summary>
    ''' Walks up from the current directory to the first folder with one of two fixed names, in any
    ''' case, and returns its path.
    ''' </summary>
    Public Function RetornaDiretorioInstalacao() As String Implements IComum.RetornaDiretorioInstalacao

        ' The search starts at the process's current directory, not at the executable's folder.
        Dim strCaminho As String = My.Computer.FileSystem.CurrentDirectory

        Try

            ' The loop has no other stop, so the current directory is expected to lie beneath a
            ' folder with one of these names.
            While My.Computer.FileSystem.GetName(strCaminho).ToLower() <> "ixsatro" And My.Computer.FileSystem.GetName(strCaminho).ToLower() <> "buddyweb"
                strCaminho = My.Computer.FileSystem.GetParentPath(strCaminho)
            End While

        Catch excecao As Exception

            Throw New Exception(excecao.Message)

        End Try

        Return strCaminho

    End Function
#End Region

#Region "ValidaCNPJCPF(pstrValor As String) As Boolean"
    ''' <summary>
    ''' Checks the two mod-11 check digits of a CNPJ (pblnCNPJ True) or a CPF. Separators are
    ''' removed and the length must then be 14 or 11, otherwise the result is False. Each digit is
    ''' multiplied by a fixed weight; a remainder below 2 gives 0, otherwise 11 minus the remainder,
    ''' so every check digit is a single digit. Any non-digit left after stripping makes Int32.Parse
    ''' throw.
    ''' </summary>
    Public Function ValidaCNPJCPF(pstrValor As String, pblnCNPJ As Boolean) As Boolean Implements IComum.ValidaCNPJCPF

        ' The flag, not the length, selects the algorithm.
        If pblnCNPJ Then 'é cnpj

            '' Altera Os Valores De Multiplicação 
            Dim MultiplicadoresPrimeiroDigito = New Integer(11) {5, 4, 3, 2, 9, 8, 7, 6, 5, 4, 3, 2}

            '' Altera Os Valores De Multiplicação 
            Dim MultiplicadoresSegundoDigito = New Integer(12) {6, 5, 4, 3, 2, 9, 8, 7, 6, 5, 4, 3, 2}

            ' Works on a copy; the argument itself is not changed.
            Dim strValor = pstrValor

            strValor = strValor.Trim()

            ' Dots, hyphens and slashes are removed so punctuated and bare input are checked the
            ' same way.
            strValor = strValor.Replace(".", String.Empty).Replace("-", String.Empty).Replace("/", String.Empty)

            ' Any other length is rejected before any digit is parsed.
            If strValor.Length <> 14 Then
                Return False
            End If

            Dim Resto As Integer
            Dim Numero As String
            ' The first 12 digits are the base for the first check digit.
            Numero = strValor.Substring(0, 12)

            Dim soma As Integer = 0

            ' Cálculo do Primeiro Dígito Verificador
            For i As Integer = 0 To 11
                ' Weights 5 down to 2, then 9 down to 2, one per base digit.
                soma += Int32.Parse(Numero(i).ToString()) * MultiplicadoresPrimeiroDigito(i)
            Next

            ' A remainder of 0 or 1 gives check digit 0; remainders 2 to 10 give 9 to 1.
            Resto = (soma Mod 11)
            If Resto < 2 Then
                Resto = 0
            Else
                Resto = 11 - Resto
            End If
            Dim Digito As String = Resto.ToString()
            Numero = Numero + Digito

            soma = 0

            ' Cálculo do Segundo Dígito Verificador
            For i As Integer = 0 To 12
                ' The second pass includes the first check digit, with weights 6 down to 2, then 9
                ' down to 2.
                soma += Int32.Parse(Numero(i).ToString()) * MultiplicadoresSegundoDigito(i)
            Next

            Resto = (soma Mod 11)
            If Resto < 2 Then
                Resto = 0
            Else
                Resto = 11 - Resto
            End If
            Digito = Digito + Resto.ToString()

            ' The two computed digits must equal the last two characters of the stripped value.
            Return strValor.EndsWith(Digito)

        Else 'é cpf

            '' Altera Os Valores De Multiplicação 
            Dim MultiplicadoresPrimeiroDigito = New Integer(8) {10, 9, 8, 7, 6, 5, 4, 3, 2}

            '' Altera Os Valores De Multiplicação 
            Dim MultiplicadoresSegundoDigito = New Integer(9) {11, 10, 9, 8, 7, 6, 5, 4, 3, 2}

            ' CPF branch: same scheme with 9 base digits.
            Dim strValor = pstrValor

            strValor = strValor.Trim()

            ' Only dots and hyphens are removed here, so a slash makes the length check fail.
            strValor = strValor.Replace(".", String.Empty).Replace("-", String.Empty)

            ' Anything other than 11 characters is rejected.
            If strValor.Length <> 11 Then
                Return False
            End If

            Dim soma As Integer = 0
            Dim Resto As Integer
            Dim Numero As String
            ' The base is the first nine digits. For 123456789 the weighted sum is 210, remainder
            ' 1, so the first check digit is 0.
            Numero = strValor.Substring(0, 9)

            ' Cálculo do Primeiro Dígito Verificador
            For i As Integer = 0 To 8
                ' Weights 10 down to 2.
                soma += Int32.Parse(Numero(i).ToString()) * MultiplicadoresPrimeiroDigito(i)
            Next

            ' Remainders below 2 give 0, others 11 minus the remainder.
            Resto = (soma Mod 11)
            If Resto < 2 Then
                Resto = 0
            Else
                Resto = 11 - Resto
            End If
            Dim Digito As String = Resto.ToString()
            Numero = Numero + Digito

            soma = 0

            ' Cálculo do Segundo Dígito Verificador
            For i As Integer = 0 To 9
                ' Second pass over ten digits with weights 11 down to 2. For 1234567890 the sum is
                ' 255, remainder 2, so the digit is 9 and "12345678909" passes.
                soma += Int32.Parse(Numero(i).ToString()) * MultiplicadoresSegundoDigito(i)
            Next

            Resto = (soma Mod 11)
            If Resto < 2 Then
                Resto = 0
            Else
                Resto = 11 - Resto
            End If
            Digito = Digito + Resto.ToString()

            ' True only when the stripped value ends with the two computed digits.
            Return strValor.EndsWith(Digito)

        End If

    End Function
#End Region

#Region "ValidaPIS(ByVal pstrValor As String) As Boolean"
    ''' <summary>
    ''' Checks the single mod-11 check digit of an 11-character PIS. The first ten digits are
    ''' weighted 3, 2, 9, 8, 7, 6, 5, 4, 3, 2; the check digit is 11 minus the remainder, and 10 or
    ''' 11 become 0. "12345678900" passes: the sum 231 leaves remainder 0, 11 becomes 0. A non-digit
    ''' character raises an error, since there is no Catch here.
    ''' </summary>
    Public Function ValidaPIS(ByVal pstrValor As String) As Boolean Implements IComum.ValidaPIS
        '*************************************************************************************
        '** Funcao: ValidaPIS
        '**
        '** Descricao: Valida Um PIS
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 23/07/2016
        '*************************************************************************************
        Dim aPis(10) As Long
        ' Serves as the loop index over the first ten digits.
        Dim Res As Integer

        ' The length is tested on the trimmed text, but the digits are read from the untrimmed
        ' argument.
        If Len(Trim(pstrValor)) <> 11 Then
            Return False
        End If

        For Res = 0 To 9
            ' Each character is converted to a number as it is stored in the Long array.
            aPis(Res) = Mid(pstrValor, Res + 1, 1)
        Next

        ' Weighted sum of the first ten digits.
        Dim soma As Integer = aPis(0) * 3 + aPis(1) * 2 + aPis(2) * 9 + aPis(3) * 8 + aPis(4) * 7 + aPis(5) * 6 + aPis(6) * 5 + aPis(7) * 4 + aPis(8) * 3 + aPis(9) * 2

        ' Remainder of the sum divided by 11, computed from integer division.
        aPis(10) = soma - Int(soma / 11) * 11

        ' Check digit before the 10 and 11 cases are reduced.
        aPis(10) = 11 - aPis(10)

        ' Remainders 0 and 1 would give 11 and 10, so they become 0.
        If aPis(10) > 9 Then aPis(10) = 0

        ' The eleventh character is compared with the computed digit as a number.
        If aPis(10) = Mid(pstrValor, 11, 1) Then
            Return True
        Else
            Return False
        End If

    End Function
#End Region

#Region "DecodificaStringURL(ByRef pstrTextoCodificado As String) As String"
    ''' <summary>
    ''' Decodes URL-encoded text with HttpUtility.UrlDecode: "+" becomes a space and %XX sequences
    ''' are read as UTF-8. The ByRef argument is not changed.
    ''' </summary>
    Public Function DecodificaStringURL(ByRef pstrTextoCodificado As String) As String Implements IComum.DecodificaStringURL
        '*************************************************************************************
        '** Funcao: DecodificaStringURL
        '**
        '** Descricao: Decodifica Um Padrão Url-Encoded E Retorna Uma Tring Comum
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 09/02/2021
        '*************************************************************************************
        Try
            '' Decodifica
            Return HttpUtility.UrlDecode(pstrTextoCodificado)
        Catch excecao As Exception
            ' Only the message of a decoding failure is kept.
            Throw New Exception(excecao.Message)
        End Try
    End Function
#End Region

#Region "DecodificaStringBase64(ByRef pstrTextoCodificado As String) As String"
    ''' <summary>
    ''' Decodes Base64 text and reads the bytes as UTF-8. Invalid Base64 makes
    ''' Convert.FromBase64String throw, and the error is rethrown with its message.
    ''' </summary>
    Public Function DecodificaStringBase64(ByRef pstrTextoCodificadoBase64 As String) As String Implements IComum.DecodificaStringBase64
        '*************************************************************************************
        '** Funcao: DecodificaStringBase64
        '**
        '** Descricao: Decodifica Um Padrão Base64 E Retorna Uma Tring Comum
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 09/02/2021
        '*************************************************************************************
        Try
            '' Decodifica
            Return Encoding.UTF8.GetString(Convert.FromBase64String(pstrTextoCodificadoBase64))
        Catch excecao As Exception
            Throw New Exception(excecao.Message)
        End Try
    End Function
#End Region

#Region "RetornaTamanhoColuna()"
    ''' <summary>
    ''' Returns a column scale factor from the primary screen's working-area width: below 1000
    ''' pixels 1.0, then 0.1 more per 200 pixels, up to 1.5 from 1800 pixels on. A width of 1366
    ''' gives 1.2.
    ''' </summary>
    Public Function RetornaTamanhoColuna() As Decimal Implements IComum.RetornaTamanhoColuna
        '***************************************************************************************
        '** Funcao          : RetornaTamanhoColuna
        '**
        '** Descricao       : Retorna O Tamanho Da Coluna Conforme A Resoluções Do Windows
        '**
        '** Retorno         : Decimal = Tamanho Da Coluna
        '**
        '** Versão          : 2.0                                                    **
        '**                   
        '** Criacao         : 13/03/2023
        '**
        '***************************************************************************************
        Try

            ' 1 is the smallest factor; every band below only raises it.
            Dim decTamanho As Decimal = 1

            ' The working area excludes the taskbar, so the factor can differ from one based on
            ' the full screen resolution.
            If My.Computer.Screen.WorkingArea.Width < 1000 Then

                decTamanho = 1

            ElseIf My.Computer.Screen.WorkingArea.Width >= 1000 And My.Computer.Screen.WorkingArea.Width < 1200 Then

                decTamanho = 1.1D

            ElseIf My.Computer.Screen.WorkingArea.Width >= 1200 And My.Computer.Screen.WorkingArea.Width < 1400 Then

                decTamanho = 1.2D

            ElseIf My.Computer.Screen.WorkingArea.Width >= 1400 And My.Computer.Screen.WorkingArea.Width < 1600 Then

                decTamanho = 1.3D

            ElseIf My.Computer.Screen.WorkingArea.Width >= 1600 And My.Computer.Screen.WorkingArea.Width < 1800 Then

                decTamanho = 1.4D

            ElseIf My.Computer.Screen.WorkingArea.Width >= 1800 Then

                decTamanho = 1.5D

            End If

            Return decTamanho

        Catch excecao As Exception
            Throw New Exception(excecao.Message)
        End Try
    End Function
#End Region

#Region "EscreveArquivoJson(pstrArquivo As String, pstrConteudo As String)"
    ''' <summary>
    ''' Writes pstrConteudo to a file named pstrArquivo plus ".json", replacing any earlier file.
    ''' Errors are rethrown through FormataErro.
    ''' </summary>
    Public Sub EscreveArquivoJson(pstrArquivo As String, pstrConteudo As String)
        '***************************************************************************************
        '** Funcao          : EscreveArquivoJson
        '**
        '** Descricao       : Escreve Em Arquivo Json
        '**
        '** Versão          : 1.0                                                    
        '**                   
        '** Criacao         : 15/06/2023
        '***************************************************************************************

        Try

            ' The extension is always appended, so the argument should not already end in ".json".
            If File.Exists(pstrArquivo & ".json") Then
                File.Delete(pstrArquivo & ".json")
            End If

            ' WriteAllText writes UTF-8 without a byte order mark.
            File.WriteAllText(pstrArquivo & ".json", pstrConteudo)

        Catch excecao As Exception

            Throw New Exception(FormataErro(EnuTipoErro.Funcao, Err, excecao))

        End Try
    End Sub
#End Region

#Region "VerificaSeEmpresaCompetenciaApurada(pstrEmpresa As String, pstrCompetencia As String) As Boolean"
    ''' <summary>
    ''' Returns the result of the database function gd_filiaismesfechado for a company and
    ''' competence, converted to Boolean. Errors are rethrown through FormataErro.
    ''' </summary>
    Public Function VerificaSeEmpresaCompetenciaApurada(pstrEmpresa As String, pstrCompetencia As String) As Boolean Implements IComum.VerificaSeEmpresaCompetenciaApurada
        '***************************************************************************************
        '** Funcao          : VerificaSeEmpresaCompetenciaApurada
        '**
        '** Descricao       : Verifica Se Empresa Está Fechada
        '**
        '** Retorno         : Boolean
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 21/06/2023
        '***************************************************************************************
        Try
            ' Both values are passed through ToSQL as text; a numeric result converts to True when
            ' it is not 0.
            Return Convert.ToBoolean(objDataBase.QuerySimples("select gd_filiaismesfechado(" & objDataBase.ToSQL(EnuTipoSQL.varchar, pstrEmpresa) & ", " & objDataBase.ToSQL(EnuTipoSQL.varchar, pstrCompetencia) & ")"))
        Catch excecao As Exception
            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))
        End Try
    End Function
#End Region

#Region "RetornaInscricaoEmpresa(pstrEmpresa As String) As String"
    ''' <summary>
    ''' Returns idempregador from empresas for a company and year; an exercicio of 0 means the
    ''' current calendar year.
    ''' </summary>
    Public Function RetornaInscricaoEmpresa(pstrEmpresa As String, Optional pintExercicio As Short = 0) As String Implements IComum.RetornaInscricaoEmpresa
        '*************************************************************************************
        '** Funcao: RetornaInscricaoEmpresa
        '**
        '** Descricao: Retorna Com Base no Codigo Da Empresa A Inscricao
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 04/01/2023
        '*************************************************************************************
        Try
            ' Only 0 is replaced; any other year is used as given.
            If pintExercicio = 0 Then
                pintExercicio = DateTime.Now.Year
            End If
            ' The query's coalesce turns a null value into an empty string.
            Return Convert.ToString(objDataBase.QuerySimples("select coalesce(e.idempregador,'') from empresas e where e.empresa = " & objDataBase.ToSQL(EnuTipoSQL.varchar, pstrEmpresa) & " and e.exercicio = " & objDataBase.ToSQL(EnuTipoSQL.integer, pintExercicio)))
        Catch excecao As Exception
            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))
        End Try
    End Function
#End Region

#Region "RetornaCNPJEmpresa(pstrEmpresa As String) As String"
    ''' <summary>
    ''' Same lookup as RetornaInscricaoEmpresa, returning cnpj; an exercicio of 0 also means the
    ''' current calendar year.
    ''' </summary>
    Public Function RetornaCNPJEmpresa(pstrEmpresa As String, Optional pintExercicio As Short = 0) As String Implements IComum.RetornaCNPJEmpresa
        '*************************************************************************************
        '** Funcao: RetornaCNPJEmpresa
        '**
        '** Descricao: Retorna Com Base no Codigo Da Empresa A Cnpj
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 04/01/2023
        '*************************************************************************************
        Try
            If pintExercicio = 0 Then
                pintExercicio = DateTime.Now.Year
            End If
            ' Company code as text and year as integer, both through ToSQL.
            Return Convert.ToString(objDataBase.QuerySimples("select coalesce(e.cnpj,'') from empresas e where e.empresa = " & objDataBase.ToSQL(EnuTipoSQL.varchar, pstrEmpresa) & " and e.exercicio = " & objDataBase.ToSQL(EnuTipoSQL.integer, pintExercicio)))
        Catch excecao As Exception
            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))
        End Try
    End Function
#End Region

#Region "SalvarArquivoBase64(pstrArquivoBase64 As String, pstrCaminhoArquivo As String)"
    ''' <summary>
    ''' Decodes Base64 content and writes the bytes to pstrCaminhoArquivo, creating the folder when
    ''' needed and replacing an existing file. The path must include a folder part. Errors are
    ''' rethrown through FormataErro.
    ''' </summary>
    Public Sub SalvarArquivoBase64(pstrArquivoBase64 As String, pstrCaminhoArquivo As String) Implements IComum.SalvarArquivoBase64
        '***************************************************************************************
        '** Funcao          : SalvarArquivoBase64
        '**
        '** Descricao       : Salva Arquivo Com Base No Arquivo Em Base64
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 11/08/2023
        '***************************************************************************************
        Try
            ' Decoding comes first, so invalid Base64 fails before any folder is created.
            Dim bytArquivo As Byte() = Convert.FromBase64String(pstrArquivoBase64)
            ' For a bare file name this is empty, and creating the folder then fails.
            Dim strDiretorio As String = Path.GetDirectoryName(pstrCaminhoArquivo)
            ' CreateDirectory also creates any missing parent folders.
            If Not Directory.Exists(strDiretorio) Then
                Directory.CreateDirectory(strDiretorio)
            End If
            ' WriteAllBytes creates the file or overwrites it.
            System.IO.File.WriteAllBytes(pstrCaminhoArquivo, bytArquivo)
        Catch excecao As Exception
            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))
        End Try
    End Sub
#End Region

#Region "CompactaArquivoZip(pstrArquivoZip As String, pstrArquivo As String, pblnAlerta As Boolean)"
    ''' <summary>
    ''' Adds one file to a zip archive under its file name alone, creating the archive when it does
    ''' not exist. If the archive already holds a non-empty entry with that name, nothing is added;
    ''' pblnAlerta then decides between raising "Já existe esse arquivo!" and returning silently.
    ''' Every error comes back as a new Exception carrying the same message.
    ''' </summary>
    Public Sub CompactaArquivoZip(pstrArquivoZip As String, pstrArquivo As String, pblnAlerta As Boolean) Implements IComum.CompactaArquivoZip
        Try
            ' The source is opened before the archive is touched, so a missing source file fails
            ' before any zip file is created. It is closed on every way out, an error included.
            Using fs As FileStream = New FileStream(pstrArquivo, FileMode.Open, FileAccess.Read)
            ' Its Name, the file name without folders, becomes the entry name and is also what the
            ' duplicate check compares.
            Dim fi As FileInfo = New FileInfo(pstrArquivo)
            Dim i As Int32 = 0
            Dim QuantLidos As Int64 = 0
            Dim bytes() As Byte
            ' Stays True unless the duplicate check below finds the name.
            Dim blnCriaEntry As Boolean = True

            ' A missing archive is first created as an empty file, which the Update-mode open
            ' below then fills.
            If Not File.Exists(pstrArquivoZip) Then
                ' The Using only creates the file and closes it straight away.
                Using fileOut As FileStream = New FileStream(pstrArquivoZip, FileMode.Create)
                End Using
            Else
                ' Opened read-only for the duplicate check and closed before the archive is opened
                ' for update.
                Using zipPesquisa As ZipArchive = System.IO.Compression.ZipFile.OpenRead(pstrArquivoZip)
                    For Each fItem As ZipArchiveEntry In zipPesquisa.Entries
                        ' Entries of length 0, folder entries included, are skipped, so an empty
                        ' entry with the same name does not block the add.
                        If fItem.Length <> 0 Then
                            ' Entry names are compared with the plain file name, so the same name
                            ' in a different folder inside the archive also counts.
                            If fi.Name = fItem.Name Then
                                blnCriaEntry = False
                                Exit For
                            End If
                        End If
                    Next
                End Using
            End If

            ' A new entry is written only when no duplicate was found.
            If blnCriaEntry Then
                Using fileZip As FileStream = New FileStream(pstrArquivoZip, FileMode.Open)
                    ' Update mode both reads the existing entries and lets new ones be added; the
                    ' archive is rewritten when it is disposed.
                    Using zip As ZipArchive = New ZipArchive(fileZip, ZipArchiveMode.Update)
                        ' CreateEntry does not replace entries; the duplicate check above is what
                        ' prevents a second one.
                        Dim zipentry As ZipArchiveEntry = zip.CreateEntry(fi.Name)
                        Using writer As Stream = zipentry.Open()
                            ' The buffer holds the whole source file, so the file is fully in
                            ' memory before it is written.
                            ReDim bytes(CInt(fs.Length) - 1)
                            ' ReadByte returns -1 at the end of the file, which ends the loop;
                            ' every other value is stored at the next position.
                            Do Until i = -1
                                i = fs.ReadByte
                                If i <> -1 Then
                                    bytes(CInt(QuantLidos)) = CType(i, Byte)
                                End If
                                QuantLidos += 1
                            Loop
                            ' The whole buffer goes into the entry in one write, compressed as it
                            ' is written.
                            writer.Write(bytes, 0, bytes.Length)
                            QuantLidos = 0
                        End Using
                    End Using
                End Using
            Else
                ' With pblnAlerta False a duplicate is skipped with no sign to the caller.
                If pblnAlerta Then
                    Throw New Exception("Já existe esse arquivo!")
                End If
            End If
            ' The Using block closes the stream as well; this closes it a little earlier.
            fs.Close()
            fi = Nothing
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
#End Region

#Region "RetornaNomeMunicipio(pCodMunicipio As String) As String"
    ''' <summary>
    ''' Returns the name from municipios for an IBGE municipality code, or an empty string when the
    ''' name is null. Errors are rethrown through FormataErro.
    ''' </summary>
    Public Function RetornaNomeMunicipio(pCodMunicipio As String) As String Implements IComum.RetornaNomeMunicipio
        '***************************************************************************************
        '** Funcao          : RetornaNomeMunicipio
        '**
        '** Descricao       : Retorna O Nome Do Municipio Com Base No CODIGO IBGE
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 12/09/2023
        '***************************************************************************************
        Try
            ' The code is passed as text through ToSQL.
            Return Convert.ToString(objDataBase.QuerySimples("select coalesce(m.nome,'') from municipios m where m.municipio = " & objDataBase.ToSQL(EnuTipoSQL.varchar, pCodMunicipio)))
        Catch excecao As Exception
            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))
        End Try
    End Function
#End Region

#Region "RetornaCodigoUF(pCodMunicipio As String) As String"
    ''' <summary>
    ''' The first two digits of an IBGE municipality code are the state number, so "3550308" goes to
    ''' the numeric overload as 35 and gives "SP".
    ''' </summary>
    Public Function RetornaCodigoUF(pCodMunicipio As String) As String Implements IComum.RetornaCodigoUF
        '***************************************************************************************
        '** Funcao          : RetornaCodigoUF
        '**
        '** Descricao       : Retorna O Cod 2 Digitos Da UF Com Base No CODIGO IBGE
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 12/09/2023
        '***************************************************************************************
        Try
            ' Non-numeric leading characters make the Short conversion fail, and the error is
            ' rethrown through FormataErro.
            Return RetornaCodigoUF(Convert.ToInt16(Left(pCodMunicipio, 2)))
        Catch excecao As Exception
            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))
        End Try
    End Function
#End Region

#Region "RetornaCodigoUF(pNroUF As Short) As String"
    ''' <summary>
    ''' Maps a two-digit state number to its two-letter abbreviation; numbers not listed give an
    ''' empty string.
    ''' </summary>
    Public Function RetornaCodigoUF(pNroUF As Short) As String Implements IComum.RetornaCodigoUF
        '***************************************************************************************
        '** Funcao          : RetornaCodigoUF
        '**
        '** Descricao       : Retorna O Cod De 2 Digitos Da UF Com Base No numero Da UF
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 12/09/2023
        '***************************************************************************************
        Dim strRetorno As String = String.Empty
        ' Numbers outside the listed set, including the gaps between groups, fall through every
        ' test.
        If pNroUF = 11 Then
            strRetorno = "RO"
        ElseIf pNroUF = 12 Then
            strRetorno = "AC"
        ElseIf pNroUF = 13 Then
            strRetorno = "AM"
        ElseIf pNroUF = 14 Then
            strRetorno = "RR"
        ElseIf pNroUF = 15 Then
            strRetorno = "PA"
        ElseIf pNroUF = 16 Then
            strRetorno = "AP"
        ElseIf pNroUF = 17 Then
            strRetorno = "TO"
        ElseIf pNroUF = 21 Then
            strRetorno = "MA"
        ElseIf pNroUF = 22 Then
            strRetorno = "PI"
        ElseIf pNroUF = 23 Then
            strRetorno = "CE"
        ElseIf pNroUF = 24 Then
            strRetorno = "RN"
        ElseIf pNroUF = 25 Then
            strRetorno = "PB"
        ElseIf pNroUF = 26 Then
            strRetorno = "PE"
        ElseIf pNroUF = 27 Then
            strRetorno = "AL"
        ElseIf pNroUF = 28 Then
            strRetorno = "SE"
        ElseIf pNroUF = 29 Then
            strRetorno = "BA"
        ElseIf pNroUF = 31 Then
            strRetorno = "MG"
        ElseIf pNroUF = 32 Then
            strRetorno = "ES"
        ElseIf pNroUF = 33 Then
            strRetorno = "RJ"
        ElseIf pNroUF = 35 Then
            strRetorno = "SP"
        ElseIf pNroUF = 41 Then
            strRetorno = "PR"
        ElseIf pNroUF = 42 Then
            strRetorno = "SC"
        ElseIf pNroUF = 43 Then
            strRetorno = "RS"
        ElseIf pNroUF = 50 Then
            strRetorno = "MS"
        ElseIf pNroUF = 51 Then
            strRetorno = "MT"
        ElseIf pNroUF = 52 Then
            strRetorno = "GO"
        ElseIf pNroUF = 53 Then
            strRetorno = "DF"
        End If
        Return strRetorno
    End Function
#End Region

#Region "ExtrairArquivoZip(pArquivoZip As String, pExtrairPara As String)"
    ''' <summary>
    ''' Extracts every file entry of a zip archive into pExtrairPara, overwriting files with the
    ''' same name. An entry whose resolved path would land outside the target folder is skipped. A
    ''' missing archive raises FileNotFoundException. No errors are caught here.
    ''' </summary>
    Public Sub ExtrairArquivoZip(pArquivoZip As String, pExtrairPara As String)
        '***************************************************************************************
        '** Funcao          : ExtrairArquivoZip
        '**
        '** Descricao       : Extrai Um Arquivo Zip
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 24/09/2023
        '***************************************************************************************
        pExtrairPara = Path.GetFullPath(pExtrairPara)

        ' The trailing separator keeps the prefix check below exact: without it a target of C:\out
        ' would also accept paths under C:\output.
        If Not pExtrairPara.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            pExtrairPara += Path.DirectorySeparatorChar
        End If

        ' Checked before opening, so the caller gets FileNotFoundException with the archive path.
        If Not File.Exists(pArquivoZip) Then
            Throw New FileNotFoundException("O arquivo especificado não existe.", pArquivoZip)
        End If

        ' OpenRead reads entries without changing the archive.
        Using objArquivoZip As ZipArchive = ZipFile.OpenRead(pArquivoZip)
            For Each entry As ZipArchiveEntry In objArquivoZip.Entries

                ' Names ending in "/" are folder entries; their folders appear as files are
                ' extracted.
                If Not entry.FullName.EndsWith("/") Then
                    ' GetFullPath resolves ".." segments, so the result can be compared with the
                    ' target folder.
                    Dim caminhoCompleto As String = Path.GetFullPath(Path.Combine(pExtrairPara, entry.FullName))

                    ' Entries that resolve outside the target folder are skipped without an error;
                    ' the comparison ignores case.
                    If caminhoCompleto.StartsWith(pExtrairPara, StringComparison.OrdinalIgnoreCase) Then
                        ' Creates any folders the entry path needs.
                        Directory.CreateDirectory(Path.GetDirectoryName(caminhoCompleto))

                        ' File.Create replaces an existing file of the same name.
                        Using fileStream As FileStream = File.Create(caminhoCompleto)
                            Using objEntrada As Stream = entry.Open()
                                objEntrada.CopyTo(fileStream)
                            End Using
                        End Using
                    End If
                End If

            Next
        End Using
    End Sub
#End Region

#Region "RetornaRazaoSocial(pEmpresa As String, Optional pExercicio As Short = 0) As String"
    ''' <summary>
    ''' Returns the company name from empresas for a company and year. The year falls back from the
    ''' argument to FiltroInfo.Exercicio, then to the year inside FiltroInfo.Competencia.
    ''' </summary>
    Public Function RetornaRazaoSocial(pEmpresa As String, Optional pExercicio As Short = 0) As String
        '***************************************************************************************
        '** Funcao          : RetornaRazaoSocial
        '**
        '** Descricao       : Retorna A Razao Social Com Base Na Empresa
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 26/09/2023
        '***************************************************************************************
        If pExercicio = 0 Then
            ' Shared filter state supplies the year when the caller passes none.
            pExercicio = FiltroInfo.Exercicio
            If pExercicio = 0 Then
                pExercicio = RetornaExercicio(FiltroInfo.Competencia)
            End If
        End If
        ' The query's coalesce turns a null name into an empty string.
        Return objDataBase.QuerySimples("select coalesce(e.razaosocial,'') from empresas e where e.empresa = " & objDataBase.ToSQL(EnuTipoSQL.varchar, pEmpresa) & " and e.exercicio = " & objDataBase.ToSQL(EnuTipoSQL.integer, pExercicio))
    End Function
#End Region

#Region "RetornaCodigoPlano(pEmpresa As String) As String"
    ''' <summary>
    ''' Returns the company whose own chart of accounts applies: the company itself when its
    ''' planoproprio is "P", otherwise the company joined through gd_returnfield(e.matriz,
    ''' e.empresa) in the same year when that one's flag is "P", else "000000". The year comes from
    ''' FiltroInfo.Exercicio or, when that is 0, from FiltroInfo.Competencia.
    ''' </summary>
    Public Function RetornaCodigoPlano(pEmpresa As String) As String Implements IComum.RetornaCodigoPlano
        '***************************************************************************************
        '** Funcao          : RetornaCodigoPlano
        '**
        '** Descricao       : Retorna O Codigo Do Plano 
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 03/10/2023
        '***************************************************************************************
        Dim intExercicio As Short = FiltroInfo.Exercicio
        ' RetornaExercicio gives 0 when the competence is empty too, and the query then uses 0 as
        ' the year.
        If intExercicio = 0 Then
            intExercicio = RetornaExercicio(FiltroInfo.Competencia)
        End If
        ' The left join keeps the company even when no row matches the join, and the result falls
        ' back to "000000".
        Return objDataBase.QuerySimples("select case when coalesce(e.planoproprio,'') = 'P' then e.empresa else  case when coalesce(m.planoproprio,'') = 'P' then m.empresa else '000000' end end from empresas e left join empresas m on m.empresa = gd_returnfield(e.matriz, e.empresa) and m.exercicio = e.exercicio where e.empresa = " & objDataBase.ToSQL(EnuTipoSQL.varchar, pEmpresa) & " and e.exercicio = " & objDataBase.ToSQL(EnuTipoSQL.integer, intExercicio))
    End Function
#End Region

#Region "RetornaRazaoSocialEmpresa(pEmpresa As String) As String"
    ''' <summary>
    ''' Looks up a company name by code or by CNPJ, for the year in FiltroInfo.Exercicio, which is
    ''' used without any fallback.
    ''' </summary>
    Public Function RetornaRazaoSocialEmpresa(pEmpresa As String) As String Implements IComum.RetornaRazaoSocialEmpresa
        '***************************************************************************************
        '** Funcao          : RetornaRazaoSocialEmpresa
        '**
        '** Descricao       : Retorna Com Base Na Empresa A Razao Social 
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 08/04/2024
        '***************************************************************************************
        Try
            ' Six characters are treated as a company code; any other length is searched as a
            ' CNPJ.
            If pEmpresa.Length = 6 Then
                Return Convert.ToString(objDataBase.QuerySimples("select coalesce(e.razaosocial,'') from empresas e where e.empresa = " & objDataBase.ToSQL(EnuTipoSQL.varchar, pEmpresa) & " and e.exercicio = " & objDataBase.ToSQL(EnuTipoSQL.integer, Modelo.FiltroInfo.Exercicio)))
            Else
                ' The CNPJ must be stored the same way it is passed, since the match is exact.
                Return Convert.ToString(objDataBase.QuerySimples("select coalesce(e.razaosocial,'') from empresas e where e.cnpj = " & objDataBase.ToSQL(EnuTipoSQL.varchar, pEmpresa) & " and e.exercicio = " & objDataBase.ToSQL(EnuTipoSQL.integer, Modelo.FiltroInfo.Exercicio)))
            End If
        Catch excecao As Exception
            Throw New Exception(excecao.Message)
        End Try
    End Function
#End Region

#Region "RetornaRazaoSocialFornecedor(pCodigo As Integer) As String"
    ''' <summary>
    ''' Returns a supplier's name for the current filter company and year. With no company in
    ''' FiltroInfo the result is an empty string without a query.
    ''' </summary>
    Public Function RetornaRazaoSocialFornecedor(pCodigo As Integer) As String Implements IComum.RetornaRazaoSocialFornecedor
        '***************************************************************************************
        '** Funcao          : RetornaRazaoSocialFornecedor
        '**
        '** Descricao       : Retorna A Razao Social Com Base No Código Do Fornecedor
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 08/04/2024
        '***************************************************************************************
        Try

            Dim strRetorno As String = String.Empty

            ' An empty company in the shared filter skips the lookup.
            If Not String.IsNullOrEmpty(FiltroInfo.Empresa) Then

                ' The supplier table's company key comes from gd_empresafornecedor, given the
                ' filter company and year.
                strRetorno = Convert.ToString(objDataBase.QuerySimples("select coalesce(f.razaosocial,'') from fornecedores f where f.empresa = gd_empresafornecedor(" + objDataBase.ToSQL(EnuTipoSQL.varchar, FiltroInfo.Empresa) + ", " + objDataBase.ToSQL(EnuTipoSQL.integer, FiltroInfo.Exercicio) + ") and f.fornecedor = " + objDataBase.ToSQL(EnuTipoSQL.integer, pCodigo)))

            End If

            Return strRetorno

        Catch excecao As Exception
            Throw New Exception(excecao.Message)
        End Try
    End Function
#End Region

#Region "RetornaRazaoSocialCliente(pCodigo As Integer) As String"
    ''' <summary>
    ''' Returns a client's name for the current filter company and year, or an empty string when
    ''' FiltroInfo has no company.
    ''' </summary>
    Public Function RetornaRazaoSocialCliente(pCodigo As Integer) As String Implements IComum.RetornaRazaoSocialCliente
        '***************************************************************************************
        '** Funcao          : RetornaRazaoSocialCliente
        '**
        '** Descricao       : Retorna A Razao Social Com Base No Código Do Cliente 
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 08/04/2024
        '***************************************************************************************
        Try

            Dim strRetorno As String = String.Empty

            ' Same guard as the supplier lookup: no filter company, no query.
            If Not String.IsNullOrEmpty(FiltroInfo.Empresa) Then

                strRetorno = Convert.ToString(objDataBase.QuerySimples("select coalesce(c.razaosocial,'') from clientes c where c.empresa = gd_empresacliente(" + objDataBase.ToSQL(EnuTipoSQL.varchar, FiltroInfo.Empresa) + ", " + objDataBase.ToSQL(EnuTipoSQL.integer, FiltroInfo.Exercicio) + ") and c.cliente = " + objDataBase.ToSQL(EnuTipoSQL.integer, pCodigo)))

            End If

            Return strRetorno

        Catch excecao As Exception
            Throw New Exception(excecao.Message)
        End Try
    End Function
#End Region

#Region "RetornaTipoLucroEmpresa(pEmpresa As String, pCompetencia As String) As String"
    ''' <summary>
    ''' Returns tipolucro from empresacompetencias for one company and competence, an empty string
    ''' when the value is null.
    ''' </summary>
    Public Function RetornaTipoLucroEmpresa(pEmpresa As String, pCompetencia As String) As String Implements IComum.RetornaTipoLucroEmpresa
        '***************************************************************************************
        '** Funcao          : RetornaTipoLucroEmpresa
        '**
        '** Descricao       : Retorna O Tipo De Lucro Da Empresa
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 19/04/2024
        '***************************************************************************************
        Return objDataBase.QuerySimples("select coalesce(ec.tipolucro,'') from empresacompetencias ec where ec.empresa = " + objDataBase.ToSQL(EnuTipoSQL.varchar, pEmpresa) + " and ec.competencia = " + objDataBase.ToSQL(EnuTipoSQL.varchar, pCompetencia))
    End Function
#End Region

#Region "RetornaTipoContabilEmpresa(pEmpresa As String, pExercicio As Short) As String"
    ''' <summary>
    ''' Returns tipocontabil from empresas for one company and year, an empty string when the value
    ''' is null.
    ''' </summary>
    Public Function RetornaTipoContabilEmpresa(pEmpresa As String, pExercicio As Short) As String Implements IComum.RetornaTipoContabilEmpresa
        '***************************************************************************************
        '** Funcao          : RetornaTipoContabilEmpresa
        '**
        '** Descricao       : Retorna O Tipo De Contábil Da Empresa
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 22/04/2024
        '***************************************************************************************
        Return objDataBase.QuerySimples("select coalesce(e.tipocontabil,'') from empresas e where e.empresa = " + objDataBase.ToSQL(EnuTipoSQL.varchar, pEmpresa) + " and e.exercicio = " + objDataBase.ToSQL(EnuTipoSQL.integer, pExercicio))
    End Function
#End Region

#Region "RetornaInicioSpedContribuicoes(pEmpresa As String, pExercicio As Short) As String"
    ''' <summary>
    ''' Returns spedpiscofins from empresas for one company and year, an empty string when the value
    ''' is null.
    ''' </summary>
    Public Function RetornaInicioSpedContribuicoes(pEmpresa As String, pExercicio As Short) As String Implements IComum.RetornaInicioSpedContribuicoes
        '***************************************************************************************
        '** Funcao          : RetornaInicioSpedContribuicoes
        '**
        '** Descricao       : Retorna O Inicio Do Sped Contribuicoes
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 31/05/2024
        '***************************************************************************************
        Return objDataBase.QuerySimples("select coalesce(e.spedpiscofins,'') from empresas e where e.empresa = " + objDataBase.ToSQL(EnuTipoSQL.varchar, pEmpresa) + " and e.exercicio = " + objDataBase.ToSQL(EnuTipoSQL.integer, pExercicio))
    End Function
#End Region

#Region "VerificaSeEmpresaTemCentroCusto(pEmpresa As String, pExercicio As Short) As Boolean"
    ''' <summary>
    ''' True when the company's tcentrocusto for the year is not 0; a null value counts as 0.
    ''' </summary>
    Public Function VerificaSeEmpresaTemCentroCusto(pEmpresa As String, pExercicio As Short) As Boolean Implements IComum.VerificaSeEmpresaTemCentroCusto
        '***************************************************************************************
        '** Funcao          : VerificaSeEmpresaTemCentroCusto
        '**
        '** Descricao       : Verifica se a empresa utiliza centro de custo
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 02/08/2024
        '***************************************************************************************
        Try
            ' Convert.ToBoolean gives True for any non-zero number.
            Return Convert.ToBoolean(objDataBase.QuerySimples("select coalesce(e.tcentrocusto,0) from empresas e where e.empresa = " + objDataBase.ToSQL(EnuTipoSQL.varchar, pEmpresa) + " and e.exercicio = " + objDataBase.ToSQL(EnuTipoSQL.integer, pExercicio)))
        Catch excecao As Exception
            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))
        End Try
    End Function
#End Region

#Region "VerificaSeEmpresaContabilizaRetencao(pEmpresa As String, pExercicio As Short) As Boolean"
    ''' <summary>
    ''' True when the company's contabilizaret for the year is not 0; a null value counts as 0.
    ''' </summary>
    Public Function VerificaSeEmpresaContabilizaRetencao(pEmpresa As String, pExercicio As Short) As Boolean Implements IComum.VerificaSeEmpresaContabilizaRetencao
        '***************************************************************************************
        '** Funcao          : VerificaSeEmpresaContabilizaRetencao
        '**
        '** Descricao       : Verifica se a empresa utiliza contablizar retenção
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 30/10/2024
        '***************************************************************************************
        Try
            Return Convert.ToBoolean(objDataBase.QuerySimples("select coalesce(e.contabilizaret,0) from empresas e where e.empresa = " + objDataBase.ToSQL(EnuTipoSQL.varchar, pEmpresa) + " and e.exercicio = " + objDataBase.ToSQL(EnuTipoSQL.integer, pExercicio)))
        Catch excecao As Exception
            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))
        End Try
    End Function
#End Region

#Region "VerificaSeExistrTrigger(pTabela As String, pTrigger As String) As Boolean"
    ''' <summary>
    ''' True when gdsystriggers has at least one row for the given table and trigger name. Errors
    ''' are rethrown through FormataErro.
    ''' </summary>
    Public Function VerificaSeExistrTrigger(pTabela As String, pTrigger As String) As Boolean Implements IComum.VerificaSeExistrTrigger
        '***************************************************************************************
        '** Funcao          : VerificaSeExistrTrigger
        '**
        '** Descricao       : Verifica Se Existe A Trigger Para A Tabela
        '**
        '** Retorno         : Boolean
        '**
        '** Versão          : 2.0                                                    
        '**                   
        '** Criacao         : 30/04/2025
        '***************************************************************************************
        Try
            ' The count is compared with 0 before the conversion, so the Boolean comes from that
            ' comparison.
            Return Convert.ToBoolean(objDataBase.QuerySimples("select count(*) from gdsystriggers where table_ = " & objDataBase.ToSQL(EnuTipoSQL.varchar, pTabela) & " and trigger_ = " & objDataBase.ToSQL(EnuTipoSQL.varchar, pTrigger)) > 0)
        Catch excecao As Exception
            Throw New Exception(FormataErro(EnuTipoErro.Sub, Err, excecao))
        End Try
    End Function
#End Region

#Region "SoTemNumero(pstrTexto As String) As Boolean"
    ''' <summary>
    ''' True only for non-empty text made entirely of the characters 0 to 9. An empty string gives
    ''' False; Nothing raises an error that is rethrown through FormataErro.
    ''' </summary>
    Public Function SoTemNumero(pstrTexto As String) As Boolean Implements IComum.SoTemNumero
        '*************************************************************************************
        '** Funcao: SoTemNumero
        '**
        '** Descricao: Verifica Se A String Contem Somente Números
        '**
        '** Versoes: 1.0
        '**
        '** Criacao: 21/08/2003 
        '*************************************************************************************
        Try
            Dim blnRetorno As Boolean = False
            ' Empty text never enters the loop and stays False.
            If pstrTexto.Length > 0 Then
                blnRetorno = True
                For i As Int32 = 0 To pstrTexto.Length - 1
                    ' Any character that is not one of the ten digits ends the scan with False;
                    ' spaces, signs and separators all fail.
                    If pstrTexto.Substring(i, 1) <> "0" And pstrTexto.Substring(i, 1) <> "1" And pstrTexto.Substring(i, 1) <> "2" And pstrTexto.Substring(i, 1) <> "3" And pstrTexto.Substring(i, 1) <> "4" And pstrTexto.Substring(i, 1) <> "5" And pstrTexto.Substring(i, 1) <> "6" And pstrTexto.Substring(i, 1) <> "7" And pstrTexto.Substring(i, 1) <> "8" And pstrTexto.Substring(i, 1) <> "9" Then
                        blnRetorno = False
                        Exit For
                    End If
                Next
            End If
            Return blnRetorno
        Catch excecao As Exception
            Throw New Exception(FormataErro(EnuTipoErro.Funcao, Err, excecao))
        End Try
    End Function
#End Region

End Class
