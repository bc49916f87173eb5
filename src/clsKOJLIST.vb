' Holds one record of many named values as private fields, each behind a public property that only
' reads or writes it, with no validation, events or computed results. Three 20-slot arrays can be
' reached only one element at a time through indexed properties, and sPrgMonth is the default one.
' Fields from _pGyoNm on form a second block in which sixteen _dKan fields and sixteen _dMis
' fields carry the same suffixes in the same order. Option Explicit and Option Strict are on, so
' every narrowing conversion into these properties must be written out. No call order is required:
' any property can be set or read at any time.
Option Explicit On
Option Strict On

''' <summary>
''' No constructor is declared, so New clsKOJLIST() gives Integer and Decimal fields of 0, String
''' fields of Nothing, and arrays already allocated with every slot 0.
''' </summary>
Public Class clsKOJLIST
    ''' <summary>
    ''' Zero is both the default and a storable value, so an instance that was never assigned
    ''' lKojiCd cannot be told apart from one set to 0; no uniqueness or range check is made.
    ''' </summary>
    Private _lKojiCd As Integer                                                   '꼵튉게
    Private _sGyoCd As Integer                                                    '‹Æ¨ü°ÄÞ
    Private _sEntryMonNo As Integer                                                        'ΌŸ±°ÄÞ
    Private _pKojiNm As String                                        '꼵Ė      XXÓ@Šwx Á¾Ø°Ù³ ÑÓÎß
    Private _pShortNm As String                                      '5•¶š
    Private _pKojiBasho As String                                         'ΌŸꊁìž¼
    Private _sHojoCd As Integer                                                   '•⚠ü°ÄÞ
    Private _pHachuNm As String                                              '豒ڕ¼
    Private _sDairi As Integer                                           '11:¿¾½Ý°Ð 0:Á¾Ø°Ù³ÑÓÎß
    Private _sGijutsu As Integer                                 '5:ºĘ¸Ûޯ Ń¿¾½Ý°Ð 31:ÎØ                                                Šwx0@ÖÑãâÓÞÀÊÞ
    Private _cKanMin As Integer                                        '1:Š®¬ę@4:åę
    Private _cMotoShita As Integer                                     '1:³ŹĎß Ń0:ªÝŒÀŽó
    ''' <summary>
    ''' Decimal keeps base-10 fractions exact, so 0.1D + 0.2D is stored as exactly 0.3D, unlike
    ''' Double.
    ''' </summary>
    Private _sJikoRistu As Decimal                                '©ČSΔ
    Private _sPrgKishu As Decimal                                 '¹¸Ø®Ģ¸‚ž
    ''' <summary>
    ''' In VB the 19 is the upper bound, giving 20 elements at indices 0 to 19, created with the
    ''' instance and all 0; index 20 or -1 throws IndexOutOfRangeException.
    ''' </summary>
    Private _sPrgMonth(19) As Decimal                          '¹¸Ø®Ģ¸‚ž_œÝ
    Private _cKeiyakuKbn As Integer                                    'ŒŽ@0:ȱšÐŒž»x/1:Êۂŏo
    Private _cMiseKojiKbn As Integer                         '1:³ĎÀŽó@0:ĎÀŽó x³ĎÀŽó 9:ĎÀŽóŻÝžŻÝ(‹ŞŽę)
    Private _sKeyakuEntry As Integer                         '1:ŒŽ@Œė@0:ŒŽ@‰č x11:š¹Ü× Ń31:¬Þŝޯ Á35:³³ Áۤ36:Æ°ÃÞ‚Q 39:¯À 51:ɚ Šwx
    ''' <summary>
    ''' Same 20-slot size as _sPrgMonth and _lKanKojiFuri, so a loop For i = 0 To 19 reaches each
    ''' slot of all three without going out of range.
    ''' </summary>
    Private _lMiseKojiFuri(19) As Integer                        'ĎꔯĚ¯ ¯ę¯ĸš
    Private _lKanKojiFuri(19) As Integer                          '®¬ę³Ę¯ ¯ę¯ĸš
    Private _lShunkoYmd As Integer                             '¼©·üŻÝ
    Private _dTorisage As Decimal                                               'ĉI•Û—Ø
    Private _dKyotuKehi As Decimal                                '‹€’Ę’ńî—ند
    Private _KanNenGet As Integer
    '_______________ˆÈ‰ºQ‚Ə—p----------------------------------
    Private _pGyoNm As String
    ''' <summary>
    ''' String fields such as this stay Nothing until assigned, so reading pTantoNm.Length on a
    ''' fresh instance throws NullReferenceException, while the &amp; operator treats Nothing as an
    ''' empty string.
    ''' </summary>
    Private _pTantoNm As String             '’S“–Ҽ½Ž÷ Œ`Œê—p
    Private _dKeiyaku As Decimal                                'ŒŽ@—lŒo‚ε@—p
    Private _dKiykZei As Decimal                                'ŠψšŒoζǑÎŰŠz@Œ`XV—p
    ''' <summary>
    ''' Declared Integer, so any whole number is kept, not just 0 and 1; nothing here maps it to
    ''' Boolean.
    ''' </summary>
    Private _bKan As Integer                                    'Š®¬{‚ƂȂŒę•ŞŒ`Œê—p
    ''' <summary>
    ''' First of sixteen _dKan amounts. _dMisUke onward repeats the same sixteen suffixes in the
    ''' same order, so adding or removing a member in one group breaks that pairing unless the other
    ''' group is changed to match.
    ''' </summary>
    Private _dKanUke As Decimal                                    'Š®¬@–{­@ڎは—p
    Private _dKanZei As Decimal                                    'Š®¬@—pXV—p
    Private _dKanSyu As Decimal                               'Š®¬@‹āζŽžڎは—p
    Private _dKanMiSyu As Decimal                                    'Š®¬@–ĘŽÀŽžڎは—p
    Private _dKanZai As Decimal                                    'Š®¬ ޻޲đމ–Ў¼ڎは—p       ________________________
    Private _dKanRou As Decimal                                    'Š®¬@۳ъ֌WڎÐŒ—p
    Private _dKanGai As Decimal                                    'Š®¬ гŜЌÐŒė•ŞŒ`Œê—p
    Private _dKanKei As Decimal                                    'Š®¬@Œ±Ý¸ŢÀ€Žž@Œė—p
    Private _dKanGen As Decimal                                    'Š®¬@Œo”ïŽžŚŒÀ—p
    Private _dKanJks As Decimal                               'Š®¬@“¯ܑւ±‚Ķ—p
    Private _dKanYsz As Decimal                                'Š®¬@—\‘ő‹āŠz@Œ±•ޑ֌¸—p
    Private _dKanDek As Decimal                                'Š®¬@‡Žן오Ƀđڎは—p
    Private _dKanAri As Decimal                             'Š®¬@Ŧމ–Ў¼@đڎは—p
    Private _dKanSinP As Decimal                                'Š®¬@۴Ї‚˺΄Է‚´Ķ—p
    Private _dKanYosP As Decimal                               'Š®¬š܁@Ŗآޕ¼@Æ°ÃÞ“ü—Í—p
    Private _dKanRekP As Decimal                            'Š®¬ ˜Øޱف@Æ°ÃÞ‹“ü—Í—p
    ''' <summary>
    ''' Counterpart of _dKanUke; the two groups hold independent values, and nothing in the class
    ''' copies or totals across them.
    ''' </summary>
    Private _dMisUke As Decimal                             'ĎÀŽó@ڎは—p–{­@
    Private _dMisZei As Decimal                             'ĎÀŽó@ڎは—pXV—p
    Private _dMisSyu As Decimal                             'ĎÀŽó@ڎは—p‹āζŽž
    Private _dMisMiSyu As Decimal                           'ĎÀŽó@ڎは—pWŽًđžŽž
    Private _dMisZai As Decimal                             'ĎÀŽóđœÝÀޖvŸ°@đڎは—p
    Private _dMisRou As Decimal                             'ĎÀŽó۳ъ֌WڎÐŒ—p
    Private _dMisGai As Decimal                             'ĎÀŽóгŜކ¼ڎは
    Private _dMisKei As Decimal                             'ĎÀŽóΔŽžŚŒÀ
    Private _dMisGen As Decimal                             'ĎÀŽóŒo”ïŽžŚŒÀ
    Private _dMisJks As Decimal                             'ĎÀŽó‹æ•Ş  “¯ܑւ±‚Ķ   “ü—Í“¯ꏊ꼵Ė–Ў¼Łڎ‚Ķ @#3726
    Private _dMisYsz As Decimal                             'ĎÀŽó@•ړŚŸ×‚é—\‘ő‹āŠz
    Private _dMisDek As Decimal                             '¯ÀÜÀŋ¸ŢÀ ‡Žן오–Ў¼ڎは “ü—Í“¯ꏊ꼵Ė–Ў¼Łڎ‚Ķ @#3726
    Private _dMisAri As Decimal                             '¯ÀÜÀŋ¸ŢÀ Æ°ÃÞڎは @#4077@ ޻޲Æ°ÃÞ@@@@@@@@
    Private _dMisSinP As Decimal                             'ĎÀŽó@۴Ї‚˺΄Է‚´Ķ—p
    Private _dMisYosP As Decimal                             'ĎÀŽóŖآޕ¼@Æ°ÃÞ“ü—Í—p
    ''' <summary>
    ''' Last _dMis field, matching _dKanRekP; its property at the end of the class uses Set(value)
    ''' without ByVal, which VB treats the same way.
    ''' </summary>
    Private _dMisRekP As Decimal

    ''' <summary>
    ''' Every property in this class follows this shape: Get returns the field and Set overwrites
    ''' it, so a negative number such as -1 is stored unchanged.
    ''' </summary>
    Public Property lKojiCd() As Integer
        Get
            Return _lKojiCd
        End Get
        Set(ByVal value As Integer)
            _lKojiCd = value
        End Set
    End Property
    Public Property sGyoCd() As Integer
        Get
            Return _sGyoCd
        End Get
        Set(ByVal value As Integer)
            _sGyoCd = value
        End Set
    End Property
    Public Property sEntryMonNo() As Integer
        Get
            Return _sEntryMonNo
        End Get
        Set(ByVal value As Integer)
            _sEntryMonNo = value
        End Set
    End Property
    ''' <summary>
    ''' No trimming, padding or length limit is applied, so a 200-character string is returned
    ''' exactly as it was set.
    ''' </summary>
    Public Property pKojiNm() As String
        Get
            Return _pKojiNm
        End Get
        Set(ByVal value As String)
            _pKojiNm = value
        End Set
    End Property
    ''' <summary>
    ''' No length is enforced here either, so a string of any length, an empty string or Nothing is
    ''' stored as given.
    ''' </summary>
    Public Property pShortNm() As String
        Get
            Return _pShortNm
        End Get
        Set(ByVal value As String)
            _pShortNm = value
        End Set
    End Property
    Public Property pKojiBasho() As String
        Get
            Return _pKojiBasho
        End Get
        Set(ByVal value As String)
            _pKojiBasho = value
        End Set
    End Property
    Public Property sHojoCd() As Integer
        Get
            Return _sHojoCd
        End Get
        Set(ByVal value As Integer)
            _sHojoCd = value
        End Set
    End Property
    Public Property pHachuNm() As String
        Get
            Return _pHachuNm
        End Get
        Set(ByVal value As String)
            _pHachuNm = value
        End Set
    End Property
    ''' <summary>
    ''' Accepts any Integer; the class does not restrict it to particular codes.
    ''' </summary>
    Public Property sDairi() As Integer
        Get
            Return _sDairi
        End Get
        Set(ByVal value As Integer)
            _sDairi = value
        End Set
    End Property
    Public Property sGijutsu() As Integer
        Get
            Return _sGijutsu
        End Get
        Set(ByVal value As Integer)
            _sGijutsu = value
        End Set
    End Property
    Public Property cKanMin() As Integer
        Get
            Return _cKanMin
        End Get
        Set(ByVal value As Integer)
            _cKanMin = value
        End Set
    End Property
    Public Property cMotoShita() As Integer
        Get
            Return _cMotoShita
        End Get
        Set(ByVal value As Integer)
            _cMotoShita = value
        End Set
    End Property
    ''' <summary>
    ''' With Option Strict On, assigning a Double such as 0.25 here needs CDec or the D suffix
    ''' (0.25D), because the implicit narrowing does not compile.
    ''' </summary>
    Public Property sJikoRistu() As Decimal
        Get
            Return _sJikoRistu
        End Get
        Set(ByVal value As Decimal)
            _sJikoRistu = value
        End Set
    End Property
    ''' <summary>
    ''' A single Decimal stored beside the 20-slot sPrgMonth array; nothing here sums the array into
    ''' it or checks one against the other.
    ''' </summary>
    Public Property sPrgKishu() As Decimal
        Get
            Return _sPrgKishu
        End Get
        Set(ByVal value As Decimal)
            _sPrgKishu = value
        End Set
    End Property
    ''' <summary>
    ''' Default makes the indexer implicit: for an instance x, x(3) = 1.5D writes _sPrgMonth(3) and
    ''' x(3) reads it back. IDX is not checked, so x(20) throws IndexOutOfRangeException from the
    ''' array.
    ''' </summary>
    Default Public Property sPrgMonth(ByVal IDX As Integer) As Decimal
        Get
            Return _sPrgMonth(IDX)
        End Get
        Set(ByVal value As Decimal)
            _sPrgMonth(IDX) = value
        End Set
    End Property
    Public Property cKeiyakuKbn() As Integer
        Get
            Return _cKeiyakuKbn
        End Get
        Set(ByVal value As Integer)
            _cKeiyakuKbn = value
        End Set
    End Property
    Public Property cMiseKojiKbn() As Integer
        Get
            Return _cMiseKojiKbn
        End Get
        Set(ByVal value As Integer)
            _cMiseKojiKbn = value
        End Set
    End Property
    Public Property sKeyakuEntry() As Integer
        Get
            Return _sKeyakuEntry
        End Get
        Set(ByVal value As Integer)
            _sKeyakuEntry = value
        End Set
    End Property
    ''' <summary>
    ''' This property is not the default, so it must be named, as in x.lMiseKojiFuri(0) = 5. Only
    ''' single elements are exposed, so callers can neither replace nor resize the 20-slot array.
    ''' </summary>
    Public Property lMiseKojiFuri(ByVal IDX As Integer) As Integer
        Get
            Return _lMiseKojiFuri(IDX)
        End Get
        Set(ByVal value As Integer)
            _lMiseKojiFuri(IDX) = value
        End Set
    End Property
    ''' <summary>
    ''' Mirror of lMiseKojiFuri over _lKanKojiFuri, with the same bounds of 0 to 19.
    ''' </summary>
    Public Property lKanKojiFuri(ByVal IDX As Integer) As Integer
        Get
            Return _lKanKojiFuri(IDX)
        End Get
        Set(ByVal value As Integer)
            _lKanKojiFuri(IDX) = value
        End Set
    End Property
    ''' <summary>
    ''' Kept as a plain Integer; no format or range is checked on set.
    ''' </summary>
    Public Property lShunkoYmd() As Integer
        Get
            Return _lShunkoYmd
        End Get
        Set(ByVal value As Integer)
            _lShunkoYmd = value
        End Set
    End Property
    Public Property dTorisage() As Decimal
        Get
            Return _dTorisage
        End Get
        Set(ByVal value As Decimal)
            _dTorisage = value
        End Set
    End Property
    Public Property dKyotuKehi() As Decimal
        Get
            Return _dKyotuKehi
        End Get
        Set(ByVal value As Decimal)
            _dKyotuKehi = value
        End Set
    End Property
    ''' <summary>
    ''' Set(value As Integer) omits ByVal, which VB assumes anyway, so it behaves like the other
    ''' setters.
    ''' </summary>
    Public Property KanNenGet() As Integer
        Get
            Return _KanNenGet
        End Get
        Set(value As Integer)
            _KanNenGet = value
        End Set
    End Property
    ''' <summary>
    ''' First property of the block after the separator; like the first block, it does not depend on
    ''' any other property being set first.
    ''' </summary>
    Public Property pGyoNm() As String
        Get
            Return _pGyoNm
        End Get
        Set(ByVal value As String)
            _pGyoNm = value
        End Set
    End Property
    Public Property pTantoNm() As String
        Get
            Return _pTantoNm
        End Get
        Set(ByVal value As String)
            _pTantoNm = value
        End Set
    End Property
    ''' <summary>
    ''' Decimal amounts here and below hold up to 28 to 29 significant digits; arithmetic beyond
    ''' Decimal.MaxValue overflows in the caller before the value ever reaches a setter.
    ''' </summary>
    Public Property dKeiyaku() As Decimal
        Get
            Return _dKeiyaku
        End Get
        Set(ByVal value As Decimal)
            _dKeiyaku = value
        End Set
    End Property

    ''' <summary>
    ''' With Option Strict On an Integer can be assigned here directly because the conversion
    ''' widens, so dKiykZei = 1000 stores 1000D. Assigning this Decimal to an Integer property needs
    ''' CInt, which rounds halves to even: CInt(2.5D) = 2 and CInt(3.5D) = 4.
    ''' </summary>
    Public Property dKiykZei() As Decimal
        Get
            Return _dKiykZei
        End Get
        Set(ByVal value As Decimal)
            _dKiykZei = value
        End Set
    End Property
    Public Property bKan() As Integer
        Get
            Return _bKan
        End Get
        Set(ByVal value As Integer)
            _bKan = value
        End Set
    End Property
    ''' <summary>
    ''' Start of the sixteen dKan properties; each maps one-to-one to its field and to a dMis
    ''' property with the same suffix further down.
    ''' </summary>
    Public Property dKanUke() As Decimal
        Get
            Return _dKanUke
        End Get
        Set(ByVal value As Decimal)
            _dKanUke = value
        End Set
    End Property
    Public Property dKanZei() As Decimal
        Get
            Return _dKanZei
        End Get
        Set(ByVal value As Decimal)
            _dKanZei = value
        End Set
    End Property
    Public Property dKanSyu() As Decimal
        Get
            Return _dKanSyu
        End Get
        Set(ByVal value As Decimal)
            _dKanSyu = value
        End Set
    End Property
    Public Property dKanMiSyu() As Decimal
        Get
            Return _dKanMiSyu
        End Get
        Set(ByVal value As Decimal)
            _dKanMiSyu = value
        End Set
    End Property
    Public Property dKanZai() As Decimal
        Get
            Return _dKanZai
        End Get
        Set(ByVal value As Decimal)
            _dKanZai = value
        End Set
    End Property
    Public Property dKanRou() As Decimal
        Get
            Return _dKanRou
        End Get
        Set(ByVal value As Decimal)
            _dKanRou = value
        End Set
    End Property
    Public Property dKanGai() As Decimal
        Get
            Return _dKanGai
        End Get
        Set(ByVal value As Decimal)
            _dKanGai = value
        End Set
    End Property
    Public Property dKanKei() As Decimal
        Get
            Return _dKanKei
        End Get
        Set(ByVal value As Decimal)
            _dKanKei = value
        End Set
    End Property
    Public Property dKanGen() As Decimal
        Get
            Return _dKanGen
        End Get
        Set(ByVal value As Decimal)
            _dKanGen = value
        End Set
    End Property
    Public Property dKanJks() As Decimal
        Get
            Return _dKanJks
        End Get
        Set(ByVal value As Decimal)
            _dKanJks = value
        End Set
    End Property
    Public Property dKanYsz() As Decimal
        Get
            Return _dKanYsz
        End Get
        Set(ByVal value As Decimal)
            _dKanYsz = value
        End Set
    End Property
    Public Property dKanDek() As Decimal
        Get
            Return _dKanDek
        End Get
        Set(ByVal value As Decimal)
            _dKanDek = value
        End Set
    End Property
    Public Property dKanAri() As Decimal
        Get
            Return _dKanAri
        End Get
        Set(ByVal value As Decimal)
            _dKanAri = value
        End Set
    End Property
    Public Property dKanSinP() As Decimal
        Get
            Return _dKanSinP
        End Get
        Set(ByVal value As Decimal)
            _dKanSinP = value
        End Set
    End Property
    Public Property dKanYosP() As Decimal
        Get
            Return _dKanYosP
        End Get
        Set(ByVal value As Decimal)
            _dKanYosP = value
        End Set
    End Property
    ''' <summary>
    ''' Last dKan property; Set(value) without ByVal still passes by value.
    ''' </summary>
    Public Property dKanRekP() As Decimal
        Get
            Return _dKanRekP
        End Get
        Set(value As Decimal)
            _dKanRekP = value
        End Set
    End Property
    ''' <summary>
    ''' Start of the sixteen dMis properties, parallel to the dKan block; setting one side never
    ''' changes the other.
    ''' </summary>
    Public Property dMisUke() As Decimal
        Get
            Return _dMisUke
        End Get
        Set(ByVal value As Decimal)
            _dMisUke = value
        End Set
    End Property
    Public Property dMisZei() As Decimal
        Get
            Return _dMisZei
        End Get
        Set(ByVal value As Decimal)
            _dMisZei = value
        End Set
    End Property
    Public Property dMisSyu() As Decimal
        Get
            Return _dMisSyu
        End Get
        Set(ByVal value As Decimal)
            _dMisSyu = value
        End Set
    End Property
    Public Property dMisMiSyu() As Decimal
        Get
            Return _dMisMiSyu
        End Get
        Set(ByVal value As Decimal)
            _dMisMiSyu = value
        End Set
    End Property
    Public Property dMisZai() As Decimal
        Get
            Return _dMisZai
        End Get
        Set(ByVal value As Decimal)
            _dMisZai = value
        End Set
    End Property
    Public Property dMisRou() As Decimal
        Get
            Return _dMisRou
        End Get
        Set(ByVal value As Decimal)
            _dMisRou = value
        End Set
    End Property
    Public Property dMisGai() As Decimal
        Get
            Return _dMisGai
        End Get
        Set(ByVal value As Decimal)
            _dMisGai = value
        End Set
    End Property
    Public Property dMisKei() As Decimal
        Get
            Return _dMisKei
        End Get
        Set(ByVal value As Decimal)
            _dMisKei = value
        End Set
    End Property
    Public Property dMisGen() As Decimal
        Get
            Return _dMisGen
        End Get
        Set(ByVal value As Decimal)
            _dMisGen = value
        End Set
    End Property
    Public Property dMisJks() As Decimal
        Get
            Return _dMisJks
        End Get
        Set(ByVal value As Decimal)
            _dMisJks = value
        End Set
    End Property
    Public Property dMisYsz() As Decimal
        Get
            Return _dMisYsz
        End Get
        Set(ByVal value As Decimal)
            _dMisYsz = value
        End Set
    End Property
    Public Property dMisDek() As Decimal
        Get
            Return _dMisDek
        End Get
        Set(ByVal value As Decimal)
            _dMisDek = value
        End Set
    End Property
    Public Property dMisAri() As Decimal
        Get
            Return _dMisAri
        End Get
        Set(ByVal value As Decimal)
            _dMisAri = value
        End Set
    End Property
    Public Property dMisSinP() As Decimal
        Get
            Return _dMisSinP
        End Get
        Set(ByVal value As Decimal)
            _dMisSinP = value
        End Set
    End Property
    Public Property dMisYosP() As Decimal
        Get
            Return _dMisYosP
        End Get
        Set(ByVal value As Decimal)
            _dMisYosP = value
        End Set
    End Property
    ''' <summary>
    ''' Final property; like every other property here, it stores the value with no side effect.
    ''' </summary>
    Public Property dMisRekP() As Decimal
        Get
            Return _dMisRekP
        End Get
        Set(value As Decimal)
            _dMisRekP = value
        End Set
    End Property
End Class
