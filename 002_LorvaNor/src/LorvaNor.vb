Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization



''' <summary>
''' XmlSerializer writes each member of these enums as its own name, because no member carries
''' an XmlEnum attribute. Renaming a member therefore changes the text sent to and read from the
''' service.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum ProductNatureEnum
    
    '''<remarks/>
    KEYCARD_DEPOSIT
    
    '''<remarks/>
    CAR_SHORT_TERM_PARKING
    
    '''<remarks/>
    TRUCK_SHORT_TERM_PARKING
    
    '''<remarks/>
    POST_PAYMENT
    
    '''<remarks/>
    TICKET_LOSS
    
    '''<remarks/>
    OTHER
    
    '''<remarks/>
    REFUND
    
    '''<remarks/>
    CANCELATION_FEE
    
    '''<remarks/>
    CAR_RESERVATION_PARKING
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum ValueUnitEnum
    
    '''<remarks/>
    Usage
    
    '''<remarks/>
    Point
    
    '''<remarks/>
    ValuePoint
    
    '''<remarks/>
    Year
    
    '''<remarks/>
    Month
    
    '''<remarks/>
    Week
    
    '''<remarks/>
    Day
    
    '''<remarks/>
    Hour
    
    '''<remarks/>
    Minute
    
    '''<remarks/>
    Season
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum ValidationTypeEnum
    
    '''<remarks/>
    TimeDiscount
    
    '''<remarks/>
    PercentageDiscount
    
    '''<remarks/>
    CashDiscount
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Enum OrderTypeCode
    
    '''<remarks/>
    PRODUCT_ORDER
    
    '''<remarks/>
    TICKET_RESERVATION
    
    '''<remarks/>
    TICKET_PRODUCTION
    
    '''<remarks/>
    MANUAL_CANCELATION
    
    '''<remarks/>
    IDENTIFICATION_REPLACEMENT
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum PosTypeEnum
    
    '''<remarks/>
    AnyCashDesk
    
    '''<remarks/>
    AnyWebshop
    
    '''<remarks/>
    APS
    
    '''<remarks/>
    EasyCash
    
    '''<remarks/>
    ManualCash
    
    '''<remarks/>
    MAXXO
    
    '''<remarks/>
    OPOS
    
    '''<remarks/>
    ParkingEntryDevice
    
    '''<remarks/>
    VSM
    
    '''<remarks/>
    PPU
    
    '''<remarks/>
    Iskipass
    
    '''<remarks/>
    VWS
    
    '''<remarks/>
    MagicCube
    
    '''<remarks/>
    other
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum TicketMediaTypeEnum
    
    '''<remarks/>
    Undefined
    
    '''<remarks/>
    Barcode
    
    '''<remarks/>
    Keycard
    
    '''<remarks/>
    Magnet
    
    '''<remarks/>
    Swatch
    
    '''<remarks/>
    Bon
    
    '''<remarks/>
    Keyticket
    
    '''<remarks/>
    Receipt
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum NoOptionalMandatoryEnum
    
    '''<remarks/>
    no
    
    '''<remarks/>
    [optional]
    
    '''<remarks/>
    mandatory
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum RoundingRuleCodeEnum
    
    '''<remarks/>
    NONE
    
    '''<remarks/>
    ROUND_LOWER_PRECISION
    
    '''<remarks/>
    ROUND_HIGHER_PRECISION
    
    '''<remarks/>
    ROUND_NEAREST_PRECISION_UP
    
    '''<remarks/>
    ROUND_NEAREST_PRECISION_DOWN
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum PriceTypeEnum
    
    '''<remarks/>
    PRICE
    
    '''<remarks/>
    TARIFF
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Enum GenderTypeEnum
    
    '''<remarks/>
    Male
    
    '''<remarks/>
    Female
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum PermissionStatusEnum
    
    '''<remarks/>
    Issued
    
    '''<remarks/>
    Consumed
    
    '''<remarks/>
    Blocked
    
    '''<remarks/>
    Renewed
    
    '''<remarks/>
    Expired
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum DayOfWeekEnum
    
    '''<remarks/>
    Monday
    
    '''<remarks/>
    Tuesday
    
    '''<remarks/>
    Wednesday
    
    '''<remarks/>
    Thursday
    
    '''<remarks/>
    Friday
    
    '''<remarks/>
    Saturday
    
    '''<remarks/>
    Sunday
    
    '''<remarks/>
    PublicHoliday
    
    '''<remarks/>
    ShoppingDay
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum DeliveryModeEnum
    
    '''<remarks/>
    Mail
    
    '''<remarks/>
    Pickup
    
    '''<remarks/>
    Other
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/permission")>  _
Public Enum UsageEnum
    
    '''<remarks/>
    Unknown = 0
    
    '''<remarks/>
    Creation = 1
    
    '''<remarks/>
    Sale = 2
    
    '''<remarks/>
    Passage = 3
    
    '''<remarks/>
    ServiceUsage = 4
    
    '''<remarks/>
    Cancel = 5
    
    '''<remarks/>
    Delete = 6
    
    '''<remarks/>
    ValueChange = 7
    
    '''<remarks/>
    PayLater = 8
    
    '''<remarks/>
    Renewal = 9
    
    '''<remarks/>
    Transfer = 10
    
    '''<remarks/>
    Refund = 11
    
    '''<remarks/>
    Payment = 12
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum LanguageCodeEnum
    
    '''<remarks/>
    aa
    
    '''<remarks/>
    ab
    
    '''<remarks/>
    af
    
    '''<remarks/>
    af_ZA
    
    '''<remarks/>
    am
    
    '''<remarks/>
    ar
    
    '''<remarks/>
    ar_AE
    
    '''<remarks/>
    ar_BH
    
    '''<remarks/>
    ar_DZ
    
    '''<remarks/>
    ar_EG
    
    '''<remarks/>
    ar_IQ
    
    '''<remarks/>
    ar_JO
    
    '''<remarks/>
    ar_KW
    
    '''<remarks/>
    ar_LB
    
    '''<remarks/>
    ar_LY
    
    '''<remarks/>
    ar_MA
    
    '''<remarks/>
    ar_OM
    
    '''<remarks/>
    ar_QA
    
    '''<remarks/>
    ar_SA
    
    '''<remarks/>
    ar_SD
    
    '''<remarks/>
    ar_SY
    
    '''<remarks/>
    ar_TN
    
    '''<remarks/>
    ar_YE
    
    '''<remarks/>
    [as]
    
    '''<remarks/>
    ay
    
    '''<remarks/>
    az
    
    '''<remarks/>
    az_AZ_Cyrl
    
    '''<remarks/>
    az_AZ_Latn
    
    '''<remarks/>
    ba
    
    '''<remarks/>
    be
    
    '''<remarks/>
    be_BY
    
    '''<remarks/>
    bg
    
    '''<remarks/>
    bg_BG
    
    '''<remarks/>
    bh
    
    '''<remarks/>
    bi
    
    '''<remarks/>
    bn
    
    '''<remarks/>
    bo
    
    '''<remarks/>
    br
    
    '''<remarks/>
    ca
    
    '''<remarks/>
    ca_ES
    
    '''<remarks/>
    co
    
    '''<remarks/>
    cs
    
    '''<remarks/>
    cs_CZ
    
    '''<remarks/>
    cy
    
    '''<remarks/>
    da
    
    '''<remarks/>
    da_DK
    
    '''<remarks/>
    de
    
    '''<remarks/>
    de_AT
    
    '''<remarks/>
    de_CH
    
    '''<remarks/>
    de_DE
    
    '''<remarks/>
    de_LI
    
    '''<remarks/>
    de_LU
    
    '''<remarks/>
    dz
    
    '''<remarks/>
    el
    
    '''<remarks/>
    el_CY
    
    '''<remarks/>
    el_GR
    
    '''<remarks/>
    en
    
    '''<remarks/>
    en_AU
    
    '''<remarks/>
    en_BZ
    
    '''<remarks/>
    en_CA
    
    '''<remarks/>
    en_CB
    
    '''<remarks/>
    en_GB
    
    '''<remarks/>
    en_IE
    
    '''<remarks/>
    en_IN
    
    '''<remarks/>
    en_JM
    
    '''<remarks/>
    en_MT
    
    '''<remarks/>
    en_NZ
    
    '''<remarks/>
    en_PH
    
    '''<remarks/>
    en_SG
    
    '''<remarks/>
    en_TT
    
    '''<remarks/>
    en_US
    
    '''<remarks/>
    en_ZA
    
    '''<remarks/>
    en_ZW
    
    '''<remarks/>
    eo
    
    '''<remarks/>
    es
    
    '''<remarks/>
    es_AR
    
    '''<remarks/>
    es_BO
    
    '''<remarks/>
    es_CL
    
    '''<remarks/>
    es_CO
    
    '''<remarks/>
    es_CR
    
    '''<remarks/>
    es_DO
    
    '''<remarks/>
    es_EC
    
    '''<remarks/>
    es_ES
    
    '''<remarks/>
    es_GT
    
    '''<remarks/>
    es_HN
    
    '''<remarks/>
    es_MX
    
    '''<remarks/>
    es_NI
    
    '''<remarks/>
    es_PA
    
    '''<remarks/>
    es_PE
    
    '''<remarks/>
    es_PR
    
    '''<remarks/>
    es_PY
    
    '''<remarks/>
    es_SV
    
    '''<remarks/>
    es_US
    
    '''<remarks/>
    es_UY
    
    '''<remarks/>
    es_VE
    
    '''<remarks/>
    et
    
    '''<remarks/>
    et_EE
    
    '''<remarks/>
    eu
    
    '''<remarks/>
    eu_ES
    
    '''<remarks/>
    fa
    
    '''<remarks/>
    fa_IR
    
    '''<remarks/>
    fi
    
    '''<remarks/>
    fi_FI
    
    '''<remarks/>
    fj
    
    '''<remarks/>
    fo
    
    '''<remarks/>
    fo_FO
    
    '''<remarks/>
    fr
    
    '''<remarks/>
    fr_BE
    
    '''<remarks/>
    fr_CA
    
    '''<remarks/>
    fr_CH
    
    '''<remarks/>
    fr_FR
    
    '''<remarks/>
    fr_LU
    
    '''<remarks/>
    fr_MC
    
    '''<remarks/>
    fy
    
    '''<remarks/>
    ga
    
    '''<remarks/>
    ga_IE
    
    '''<remarks/>
    gd
    
    '''<remarks/>
    gl
    
    '''<remarks/>
    gl_ES
    
    '''<remarks/>
    gn
    
    '''<remarks/>
    gu
    
    '''<remarks/>
    gu_IN
    
    '''<remarks/>
    ha
    
    '''<remarks/>
    he
    
    '''<remarks/>
    he_IL
    
    '''<remarks/>
    hi
    
    '''<remarks/>
    hi_IN
    
    '''<remarks/>
    hr
    
    '''<remarks/>
    hr_HR
    
    '''<remarks/>
    hu
    
    '''<remarks/>
    hu_HU
    
    '''<remarks/>
    hy
    
    '''<remarks/>
    hy_AM
    
    '''<remarks/>
    ia
    
    '''<remarks/>
    id
    
    '''<remarks/>
    id_ID
    
    '''<remarks/>
    ie
    
    '''<remarks/>
    ik
    
    '''<remarks/>
    [in]
    
    '''<remarks/>
    in_ID
    
    '''<remarks/>
    [is]
    
    '''<remarks/>
    is_IS
    
    '''<remarks/>
    it
    
    '''<remarks/>
    it_CH
    
    '''<remarks/>
    it_IT
    
    '''<remarks/>
    iw
    
    '''<remarks/>
    iw_IL
    
    '''<remarks/>
    ja
    
    '''<remarks/>
    ja_JP
    
    '''<remarks/>
    ji
    
    '''<remarks/>
    jw
    
    '''<remarks/>
    ka
    
    '''<remarks/>
    ka_GE
    
    '''<remarks/>
    kk
    
    '''<remarks/>
    kk_KZ
    
    '''<remarks/>
    kl
    
    '''<remarks/>
    km
    
    '''<remarks/>
    kn
    
    '''<remarks/>
    kn_IN
    
    '''<remarks/>
    ko
    
    '''<remarks/>
    ko_KR
    
    '''<remarks/>
    ks
    
    '''<remarks/>
    ku
    
    '''<remarks/>
    ky
    
    '''<remarks/>
    ky_KG
    
    '''<remarks/>
    la
    
    '''<remarks/>
    ln
    
    '''<remarks/>
    lo
    
    '''<remarks/>
    lt
    
    '''<remarks/>
    lt_LT
    
    '''<remarks/>
    lv
    
    '''<remarks/>
    lv_LV
    
    '''<remarks/>
    mg
    
    '''<remarks/>
    mi
    
    '''<remarks/>
    mk
    
    '''<remarks/>
    mk_MK
    
    '''<remarks/>
    ml
    
    '''<remarks/>
    mn
    
    '''<remarks/>
    mn_MN
    
    '''<remarks/>
    mo
    
    '''<remarks/>
    mr
    
    '''<remarks/>
    mr_IN
    
    '''<remarks/>
    ms
    
    '''<remarks/>
    ms_BN
    
    '''<remarks/>
    ms_MY
    
    '''<remarks/>
    mt
    
    '''<remarks/>
    mt_MT
    
    '''<remarks/>
    my
    
    '''<remarks/>
    na
    
    '''<remarks/>
    ne
    
    '''<remarks/>
    nl
    
    '''<remarks/>
    nl_BE
    
    '''<remarks/>
    nl_NL
    
    '''<remarks/>
    no
    
    '''<remarks/>
    no_NO
    
    '''<remarks/>
    oc
    
    '''<remarks/>
    om
    
    '''<remarks/>
    [or]
    
    '''<remarks/>
    pa
    
    '''<remarks/>
    pa_IN
    
    '''<remarks/>
    pl
    
    '''<remarks/>
    pl_PL
    
    '''<remarks/>
    ps
    
    '''<remarks/>
    pt
    
    '''<remarks/>
    pt_BR
    
    '''<remarks/>
    pt_PT
    
    '''<remarks/>
    qu
    
    '''<remarks/>
    rm
    
    '''<remarks/>
    rn
    
    '''<remarks/>
    ro
    
    '''<remarks/>
    ro_RO
    
    '''<remarks/>
    ru
    
    '''<remarks/>
    ru_RU
    
    '''<remarks/>
    rw
    
    '''<remarks/>
    sa
    
    '''<remarks/>
    sa_IN
    
    '''<remarks/>
    sd
    
    '''<remarks/>
    sg
    
    '''<remarks/>
    sh
    
    '''<remarks/>
    si
    
    '''<remarks/>
    sk
    
    '''<remarks/>
    sk_SK
    
    '''<remarks/>
    sl
    
    '''<remarks/>
    sl_SI
    
    '''<remarks/>
    sm
    
    '''<remarks/>
    sn
    
    '''<remarks/>
    so
    
    '''<remarks/>
    sq
    
    '''<remarks/>
    sq_AL
    
    '''<remarks/>
    sr
    
    '''<remarks/>
    sr_BA
    
    '''<remarks/>
    sr_CS
    
    '''<remarks/>
    sr_ME
    
    '''<remarks/>
    sr_RS
    
    '''<remarks/>
    sr_SP_Cyrl
    
    '''<remarks/>
    sr_SP_Latn
    
    '''<remarks/>
    ss
    
    '''<remarks/>
    st
    
    '''<remarks/>
    su
    
    '''<remarks/>
    sv
    
    '''<remarks/>
    sv_FI
    
    '''<remarks/>
    sv_SE
    
    '''<remarks/>
    sw
    
    '''<remarks/>
    sw_KE
    
    '''<remarks/>
    ta
    
    '''<remarks/>
    ta_IN
    
    '''<remarks/>
    te
    
    '''<remarks/>
    te_IN
    
    '''<remarks/>
    tg
    
    '''<remarks/>
    th
    
    '''<remarks/>
    th_TH
    
    '''<remarks/>
    ti
    
    '''<remarks/>
    tk
    
    '''<remarks/>
    tl
    
    '''<remarks/>
    tn
    
    '''<remarks/>
    [to]
    
    '''<remarks/>
    tr
    
    '''<remarks/>
    tr_TR
    
    '''<remarks/>
    ts
    
    '''<remarks/>
    tt
    
    '''<remarks/>
    tt_RU
    
    '''<remarks/>
    tw
    
    '''<remarks/>
    uk
    
    '''<remarks/>
    uk_UA
    
    '''<remarks/>
    ur
    
    '''<remarks/>
    ur_PK
    
    '''<remarks/>
    uz
    
    '''<remarks/>
    uz_UZ_Cyrl
    
    '''<remarks/>
    uz_UZ_Latn
    
    '''<remarks/>
    vi
    
    '''<remarks/>
    vi_VN
    
    '''<remarks/>
    vo
    
    '''<remarks/>
    wo
    
    '''<remarks/>
    xh
    
    '''<remarks/>
    yo
    
    '''<remarks/>
    zh
    
    '''<remarks/>
    zh_CHS
    
    '''<remarks/>
    zh_CHT
    
    '''<remarks/>
    zh_CN
    
    '''<remarks/>
    zh_HK
    
    '''<remarks/>
    zh_MO
    
    '''<remarks/>
    zh_SG
    
    '''<remarks/>
    zh_TW
    
    '''<remarks/>
    zu
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum ImageTypeEnum
    
    '''<remarks/>
    Jpeg
    
    '''<remarks/>
    Bitmap
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum CurrencyCodeEnum
    
    '''<remarks/>
    ADP
    
    '''<remarks/>
    AED
    
    '''<remarks/>
    AFA
    
    '''<remarks/>
    AFN
    
    '''<remarks/>
    ALL
    
    '''<remarks/>
    AMD
    
    '''<remarks/>
    ANG
    
    '''<remarks/>
    AOA
    
    '''<remarks/>
    AOK
    
    '''<remarks/>
    ARA
    
    '''<remarks/>
    ARS
    
    '''<remarks/>
    ATS
    
    '''<remarks/>
    AUD
    
    '''<remarks/>
    AWG
    
    '''<remarks/>
    AZM
    
    '''<remarks/>
    AZN
    
    '''<remarks/>
    BAD
    
    '''<remarks/>
    BAM
    
    '''<remarks/>
    BBD
    
    '''<remarks/>
    BDT
    
    '''<remarks/>
    BEF
    
    '''<remarks/>
    BGL
    
    '''<remarks/>
    BGN
    
    '''<remarks/>
    BHD
    
    '''<remarks/>
    BIF
    
    '''<remarks/>
    BMD
    
    '''<remarks/>
    BND
    
    '''<remarks/>
    BOB
    
    '''<remarks/>
    BRL
    
    '''<remarks/>
    BRR
    
    '''<remarks/>
    BSD
    
    '''<remarks/>
    BWP
    
    '''<remarks/>
    BYR
    
    '''<remarks/>
    BZD
    
    '''<remarks/>
    CAD
    
    '''<remarks/>
    CDF
    
    '''<remarks/>
    CDP
    
    '''<remarks/>
    CHF
    
    '''<remarks/>
    CLP
    
    '''<remarks/>
    CNY
    
    '''<remarks/>
    COP
    
    '''<remarks/>
    CRC
    
    '''<remarks/>
    CUP
    
    '''<remarks/>
    CVE
    
    '''<remarks/>
    CYP
    
    '''<remarks/>
    CZK
    
    '''<remarks/>
    DEM
    
    '''<remarks/>
    DJF
    
    '''<remarks/>
    DKK
    
    '''<remarks/>
    DOP
    
    '''<remarks/>
    DRP
    
    '''<remarks/>
    DZD
    
    '''<remarks/>
    ECS
    
    '''<remarks/>
    ECU
    
    '''<remarks/>
    EEK
    
    '''<remarks/>
    EGP
    
    '''<remarks/>
    ERN
    
    '''<remarks/>
    ESP
    
    '''<remarks/>
    ETB
    
    '''<remarks/>
    EUR
    
    '''<remarks/>
    FIM
    
    '''<remarks/>
    FJD
    
    '''<remarks/>
    FKP
    
    '''<remarks/>
    FRF
    
    '''<remarks/>
    GBP
    
    '''<remarks/>
    GEK
    
    '''<remarks/>
    GEL
    
    '''<remarks/>
    GHC
    
    '''<remarks/>
    GHS
    
    '''<remarks/>
    GIP
    
    '''<remarks/>
    GMD
    
    '''<remarks/>
    GNF
    
    '''<remarks/>
    GRD
    
    '''<remarks/>
    GTQ
    
    '''<remarks/>
    GWP
    
    '''<remarks/>
    GYD
    
    '''<remarks/>
    HKD
    
    '''<remarks/>
    HNL
    
    '''<remarks/>
    HRD
    
    '''<remarks/>
    HRK
    
    '''<remarks/>
    HTG
    
    '''<remarks/>
    HUF
    
    '''<remarks/>
    IDR
    
    '''<remarks/>
    IEP
    
    '''<remarks/>
    ILS
    
    '''<remarks/>
    INR
    
    '''<remarks/>
    IQD
    
    '''<remarks/>
    IRR
    
    '''<remarks/>
    ISK
    
    '''<remarks/>
    ITL
    
    '''<remarks/>
    JMD
    
    '''<remarks/>
    JOD
    
    '''<remarks/>
    JPY
    
    '''<remarks/>
    KES
    
    '''<remarks/>
    KGS
    
    '''<remarks/>
    KHR
    
    '''<remarks/>
    KIS
    
    '''<remarks/>
    KMF
    
    '''<remarks/>
    KPW
    
    '''<remarks/>
    KRW
    
    '''<remarks/>
    KWD
    
    '''<remarks/>
    KYD
    
    '''<remarks/>
    KZT
    
    '''<remarks/>
    LAK
    
    '''<remarks/>
    LBP
    
    '''<remarks/>
    LKR
    
    '''<remarks/>
    LRD
    
    '''<remarks/>
    LSL
    
    '''<remarks/>
    LTL
    
    '''<remarks/>
    LUF
    
    '''<remarks/>
    LVL
    
    '''<remarks/>
    LYD
    
    '''<remarks/>
    MAD
    
    '''<remarks/>
    MDL
    
    '''<remarks/>
    MGA
    
    '''<remarks/>
    MGF
    
    '''<remarks/>
    MKD
    
    '''<remarks/>
    MMK
    
    '''<remarks/>
    MNC
    
    '''<remarks/>
    MNT
    
    '''<remarks/>
    MOP
    
    '''<remarks/>
    MRO
    
    '''<remarks/>
    MTL
    
    '''<remarks/>
    MUR
    
    '''<remarks/>
    MVR
    
    '''<remarks/>
    MWK
    
    '''<remarks/>
    MXN
    
    '''<remarks/>
    MXP
    
    '''<remarks/>
    MYR
    
    '''<remarks/>
    MZM
    
    '''<remarks/>
    MZN
    
    '''<remarks/>
    NGN
    
    '''<remarks/>
    NIC
    
    '''<remarks/>
    NIO
    
    '''<remarks/>
    NIS
    
    '''<remarks/>
    NLG
    
    '''<remarks/>
    NOK
    
    '''<remarks/>
    NPR
    
    '''<remarks/>
    NZD
    
    '''<remarks/>
    OMR
    
    '''<remarks/>
    PAB
    
    '''<remarks/>
    PEI
    
    '''<remarks/>
    PEN
    
    '''<remarks/>
    PES
    
    '''<remarks/>
    PGK
    
    '''<remarks/>
    PHP
    
    '''<remarks/>
    PKR
    
    '''<remarks/>
    PLN
    
    '''<remarks/>
    PLZ
    
    '''<remarks/>
    PTE
    
    '''<remarks/>
    PYG
    
    '''<remarks/>
    QAR
    
    '''<remarks/>
    RMB
    
    '''<remarks/>
    ROL
    
    '''<remarks/>
    RON
    
    '''<remarks/>
    RSD
    
    '''<remarks/>
    RUB
    
    '''<remarks/>
    RUR
    
    '''<remarks/>
    RWF
    
    '''<remarks/>
    SAR
    
    '''<remarks/>
    SBD
    
    '''<remarks/>
    SCR
    
    '''<remarks/>
    SDG
    
    '''<remarks/>
    SDP
    
    '''<remarks/>
    SEK
    
    '''<remarks/>
    SGD
    
    '''<remarks/>
    SHP
    
    '''<remarks/>
    SIT
    
    '''<remarks/>
    SKK
    
    '''<remarks/>
    SLL
    
    '''<remarks/>
    SOS
    
    '''<remarks/>
    SRD
    
    '''<remarks/>
    SRG
    
    '''<remarks/>
    STD
    
    '''<remarks/>
    SUR
    
    '''<remarks/>
    SVC
    
    '''<remarks/>
    SYP
    
    '''<remarks/>
    SZL
    
    '''<remarks/>
    THB
    
    '''<remarks/>
    TJR
    
    '''<remarks/>
    TJS
    
    '''<remarks/>
    TMM
    
    '''<remarks/>
    TMT
    
    '''<remarks/>
    TND
    
    '''<remarks/>
    TOP
    
    '''<remarks/>
    TPE
    
    '''<remarks/>
    TRL
    
    '''<remarks/>
    [TRY]
    
    '''<remarks/>
    TTD
    
    '''<remarks/>
    TWD
    
    '''<remarks/>
    TZS
    
    '''<remarks/>
    UAH
    
    '''<remarks/>
    UGS
    
    '''<remarks/>
    UGX
    
    '''<remarks/>
    USD
    
    '''<remarks/>
    UYP
    
    '''<remarks/>
    UYU
    
    '''<remarks/>
    UZS
    
    '''<remarks/>
    VEB
    
    '''<remarks/>
    VEF
    
    '''<remarks/>
    VND
    
    '''<remarks/>
    VUV
    
    '''<remarks/>
    WST
    
    '''<remarks/>
    XAF
    
    '''<remarks/>
    XCD
    
    '''<remarks/>
    XOF
    
    '''<remarks/>
    XPF
    
    '''<remarks/>
    YER
    
    '''<remarks/>
    ZAR
    
    '''<remarks/>
    ZMK
    
    '''<remarks/>
    ZRZ
    
    '''<remarks/>
    ZWD
    
    '''<remarks/>
    ZWL
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")>  _
Public Enum GraphicsUnitEnum
    
    '''<remarks/>
    Display
    
    '''<remarks/>
    Document
    
    '''<remarks/>
    Inch
    
    '''<remarks/>
    Millimeter
    
    '''<remarks/>
    Pixel
    
    '''<remarks/>
    Point
    
    '''<remarks/>
    World
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")>  _
Public Enum StringAlignmentEnum
    
    '''<remarks/>
    Near
    
    '''<remarks/>
    Center
    
    '''<remarks/>
    Far
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")>  _
Public Enum StringFormatFlagEnum
    
    '''<remarks/>
    DirectionRightToLeft
    
    '''<remarks/>
    DirectionVertical
    
    '''<remarks/>
    DisplayFormatControl
    
    '''<remarks/>
    FitBlackBox
    
    '''<remarks/>
    LineLimit
    
    '''<remarks/>
    MeasureTrailingSpaces
    
    '''<remarks/>
    NoClip
    
    '''<remarks/>
    NoFontFallback
    
    '''<remarks/>
    NoWrap
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")>  _
Public Enum FontStyleEnum
    
    '''<remarks/>
    Bold
    
    '''<remarks/>
    Italic
    
    '''<remarks/>
    Regular
    
    '''<remarks/>
    Strikeout
    
    '''<remarks/>
    Underline
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")>  _
Public Enum TicketEraseModeEnum
    
    '''<remarks/>
    None
    
    '''<remarks/>
    Standard
    
    '''<remarks/>
    Fast
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")>  _
Public Enum PrintMaskUsageEnum
    
    '''<remarks/>
    Undefined
    
    '''<remarks/>
    [Default]
    
    '''<remarks/>
    Renewal
    
    '''<remarks/>
    Cancelation
    
    '''<remarks/>
    Update
    
    '''<remarks/>
    Receipt
    
    '''<remarks/>
    CreditNote
    
    '''<remarks/>
    CancelCreditNote
    
    '''<remarks/>
    SubsPayment
    
    '''<remarks/>
    Refund
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")>  _
Public Enum TextPlaceHolderEnum
    
    '''<remarks/>
    ProductName
    
    '''<remarks/>
    PackageName
    
    '''<remarks/>
    ProductTaxRate
    
    '''<remarks/>
    ProductCategory
    
    '''<remarks/>
    ValidityCategory
    
    '''<remarks/>
    OrderItemPrice
    
    '''<remarks/>
    OrderItemUnitPrice
    
    '''<remarks/>
    OrderDate
    
    '''<remarks/>
    OrderLineDiscount
    
    '''<remarks/>
    OrderConsumerCategory
    
    '''<remarks/>
    OrderPriceCategory
    
    '''<remarks/>
    OrderTransactionNumber
    
    '''<remarks/>
    OrderTotalPrice
    
    '''<remarks/>
    PaymentType
    
    '''<remarks/>
    CurrencyCode
    
    '''<remarks/>
    CurrencySymbol
    
    '''<remarks/>
    CashierNumber
    
    '''<remarks/>
    CashierName
    
    '''<remarks/>
    CashDeskNumber
    
    '''<remarks/>
    CashDeskName
    
    '''<remarks/>
    TicketSellerName
    
    '''<remarks/>
    B2BIdentifier
    
    '''<remarks/>
    B2BSalutation
    
    '''<remarks/>
    B2BName
    
    '''<remarks/>
    B2BAdditionalName
    
    '''<remarks/>
    B2BAbbreviation
    
    '''<remarks/>
    B2BAddress1stLine
    
    '''<remarks/>
    B2BAddress2ndLine
    
    '''<remarks/>
    B2BAddress3rdLine
    
    '''<remarks/>
    B2BAddress4thLine
    
    '''<remarks/>
    B2BCity
    
    '''<remarks/>
    B2BZipCode
    
    '''<remarks/>
    B2BCountryCode
    
    '''<remarks/>
    B2BRegionName
    
    '''<remarks/>
    B2BUID
    
    '''<remarks/>
    B2CIdentifier
    
    '''<remarks/>
    B2CSalutation
    
    '''<remarks/>
    B2CTitle
    
    '''<remarks/>
    B2CFirstName
    
    '''<remarks/>
    B2CAdditionalFirstName
    
    '''<remarks/>
    B2CLastName
    
    '''<remarks/>
    B2CAdditionalLastName
    
    '''<remarks/>
    B2CMiddleName
    
    '''<remarks/>
    B2CAbbreviation
    
    '''<remarks/>
    B2CGender
    
    '''<remarks/>
    B2CBirthDate
    
    '''<remarks/>
    B2CNationality
    
    '''<remarks/>
    B2CAddress1stLine
    
    '''<remarks/>
    B2CAddress2ndLine
    
    '''<remarks/>
    B2CAddress3rdLine
    
    '''<remarks/>
    B2CAddress4thLine
    
    '''<remarks/>
    B2CCity
    
    '''<remarks/>
    B2CZipCode
    
    '''<remarks/>
    B2CCountryCode
    
    '''<remarks/>
    B2CRegionName
    
    '''<remarks/>
    PermissionSerialNumber
    
    '''<remarks/>
    PermissionLocation
    
    '''<remarks/>
    PermissionValidFrom
    
    '''<remarks/>
    PermissionValidTo
    
    '''<remarks/>
    PermissionExpiryDate
    
    '''<remarks/>
    PermissionIssueTime
    
    '''<remarks/>
    DataCarrierSerialNumber
    
    '''<remarks/>
    DataCarrierChipId
    
    '''<remarks/>
    DataCarrierLuhnNumber
    
    '''<remarks/>
    DataCarrierNumber
    
    '''<remarks/>
    UserDefinedText
    
    '''<remarks/>
    Barcode
    
    '''<remarks/>
    ForeignCurrency1
    
    '''<remarks/>
    ForeignCurrency2
    
    '''<remarks/>
    ExpiryYearMinus1
    
    '''<remarks/>
    UnitPriceTaxAmount
    
    '''<remarks/>
    CashDeskCardText
    
    '''<remarks/>
    OrderItemUnitPriceReplacement
    
    '''<remarks/>
    TicketProductionSerialNumber
    
    '''<remarks/>
    CreditNoteAmount
    
    '''<remarks/>
    PIN
    
    '''<remarks/>
    ArticleGroupName
    
    '''<remarks/>
    ArticleGroupPrice
    
    '''<remarks/>
    PaymentBarcode
    
    '''<remarks/>
    Identification
    
    '''<remarks/>
    ValidatedPrice
    
    '''<remarks/>
    ValidatedTaxRate
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")>  _
Public Enum TextPrintItemConditionEnum
    
    '''<remarks/>
    Dplus1
    
    '''<remarks/>
    Predating
    
    '''<remarks/>
    Depot
    
    '''<remarks/>
    NonDepot
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub UnblockIdentificationsCompletedEventHandler(ByVal sender As Object, ByVal e As UnblockIdentificationsCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub UnblockPermissionsCompletedEventHandler(ByVal sender As Object, ByVal e As UnblockPermissionsCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub UpdatePermissionsCompletedEventHandler(ByVal sender As Object, ByVal e As UpdatePermissionsCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub GetContractorDataCompletedEventHandler(ByVal sender As Object, ByVal e As GetContractorDataCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub GetProductCatalogCompletedEventHandler(ByVal sender As Object, ByVal e As GetProductCatalogCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub GetPermissionCompletedEventHandler(ByVal sender As Object, ByVal e As GetPermissionCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub GetPermissionsCompletedEventHandler(ByVal sender As Object, ByVal e As GetPermissionsCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub GetVersionCompletedEventHandler(ByVal sender As Object, ByVal e As GetVersionCompletedEventArgs)
