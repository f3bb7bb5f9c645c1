''' <summary>
''' Defines integer codes for configuration items, readable values and runtime commands, plus small
''' enumerations for joystick axes and LED state. The three large enums use explicit, non-contiguous
''' values, so the numbers themselves carry meaning and must not be renumbered. The value and
''' command enums each give most of their codes two names.
''' </summary>
Public Enum CompilerConstantGetSetConfig As Integer
    _EE = 0
    _BKD = 1
    _OVL = 2
    _UVL = 3
    _THLD = 4
    _MXMD = 5
    _PWMF = 6
    _CPRI = 7
    _RWD = 8
    _ECHOF = 9
    _RSBR = 10
    _ACS = 11
    _AMS = 12
    _CLIN = 13
    _DFC = 14
    _DINA = 15
    _DINL = 16
    _DOA = 17
    _DOL = 18
    _AMOD = 19
    _AMIN = 20
    _AMAX = 21
    _ACTR = 22
    _ADB = 23
    _ALIN = 24
    _AINA = 25
    _AMINA = 26
    _AMAXA = 27
    _APOL = 28
    _PMOD = 29
    _PMIN = 30
    _PMAX = 31
    _PCTR = 32
    _PDB = 33
    _PLIN = 34
    _PINA = 35
    _PMINA = 36
    _PMAXA = 37
    _PPOL = 38
    _MMOD = 39
    _MXPF = 40
    _MXPR = 41
    _ALIM = 42
    _ATRIG = 43
    _ATGA = 44
    _ATGD = 45
    _KP = 46
    _KI = 47
    _KD = 48
    _PIDM = 49
    _ICAP = 50
    _MAC = 51
    _MDEC = 52
    _MVEL = 53
    _MXRPM = 54
    _MXTRN = 55
    _CLERD = 56
    _BPOL = 57
    _BLSTD = 58
    _BLFB = 59
    _BHOME = 60
    _BLL = 61
    _BHL = 62
    _BLLA = 63
    _BHLA = 64
    _SXC = 65
    _SXM = 66
    _ZAIC = 67
    _ZPAO = 68
    _ZPAC = 69
    ''' <summary>
    ''' Values 70 and 71 are skipped, so the sequence jumps from 69 to 72.
    ''' </summary>
    _EMOD = 72
    _EPPR = 73
    _ELL = 74
    _EHL = 75
    _ELLA = 76
    _EHLA = 77
    _EHOME = 78
    _SKUSE = 79
    _SKMIN = 80
    _SKMAX = 81
    _SKCTR = 82
    _SKDB = 83
    _SKLIN = 84
    _CEN = 85
    _CNOD = 86
    _CBR = 87
    _CHB = 88
    _CAS = 89
    _CLSN = 90
    _CSRT = 91
    _CTPS = 92
    _SCRO = 93
    _BMOD = 94
    _BADJ = 95
    _BADV = 96
    _BZPW = 97
    _BFBK = 98
    _BEE = 99
End Enum

''' <summary>
''' Short names from _A to _AD are followed by longer aliases from _MOTAMPS that reuse the same
''' integers, so a pair such as _A and _MOTAMPS compares equal, and converting such a value back to
''' a name can yield either.
''' </summary>
Public Enum CompilerConstantGetValue As Integer
    _A = 0
    _M = 1
    _P = 2
    _S = 3
    _C = 4
    _CB = 5
    _VAR = 6
    _SR = 7
    _CR = 8
    _BCR = 9
    _BS = 10
    _BSR = 11
    _BA = 12
    _V = 13
    _D = 14
    _DI = 15
    _AI = 16
    _PI = 17
    _T = 18
    _F = 19
    _FS = 20
    _FF = 21
    _B = 22
    _DO = 23
    _E = 24
    _CIS = 25
    _CIA = 26
    _CIP = 27
    _TM = 28
    _LK = 29
    ''' <summary>
    ''' 30 and 31 are unused in both name sets, as are 46, 47 and 50.
    ''' </summary>
    _TR = 32
    _K = 33
    _DR = 34
    _AIC = 35
    _PIC = 36
    _MA = 37
    _CL = 38
    _CAN = 39
    _CF = 40
    _MGD = 41
    _MGT = 42
    _MGM = 43
    _MGS = 44
    _MGY = 45
    _FM = 48
    _HS = 49
    _AD = 51
    ''' <summary>
    ''' The alias set has no member for 6, 39 or 40, so _VAR, _CAN and _CF have only their short
    ''' names.
    ''' </summary>
    _MOTAMPS = 0
    _MOTCMD = 1
    _MOTPWR = 2
    _ABSPEED = 3
    _ABCNTR = 4
    _BLCNTR = 5
    _RELSPEED = 7
    _RELCNTR = 8
    _BLRCNTR = 9
    _BLSPEED = 10
    _BLRSPEED = 11
    _BATAMPS = 12
    _VOLTS = 13
    _DIGIN = 14
    _DIN = 15
    _ANAIN = 16
    _PLSIN = 17
    _TEMP = 18
    _FEEDBK = 19
    _STFLAG = 20
    _FLTFLAG = 21
    _BOOL = 22
    _DIGOUT = 23
    _LPERR = 24
    _CMDSER = 25
    _CMDANA = 26
    _CMDPLS = 27
    _TIME = 28
    _LOCKED = 29
    _TRACK = 32
    _SPEKTRUM = 33
    _DREACHED = 34
    _ANAINC = 35
    _PLSINC = 36
    _MEMS = 37
    _CALIVE = 38
    _MGDET = 41
    _MGTRACK = 42
    _MGMRKR = 43
    _MGSTATUS = 44
    _MGYRO = 45
    _MOTFLAG = 48
    _HSENSE = 49
    _RAWADC = 51
End Enum

''' <summary>
''' Short names up to _BND are followed by longer aliases from _GO with the same integers; 12 and 25
''' are unused, and 6 has no alias.
''' </summary>
Public Enum CompilerConstantSetCommand As Integer
    _G = 0
    _M = 1
    _P = 2
    _S = 3
    _C = 4
    _CB = 5
    _VAR = 6
    _AC = 7
    _DC = 8
    _DS = 9
    _D1 = 10
    _D0 = 11
    _H = 13
    _EX = 14
    _MG = 15
    _MS = 16
    _PR = 17
    _PX = 18
    _PRX = 19
    _AX = 20
    _DX = 21
    _B = 22
    _SX = 23
    _CS = 24
    _RC = 26
    _EES = 27
    _BND = 28
    _GO = 0
    _MOTCMD = 1
    _MOTPOS = 2
    _MOTVEL = 3
    _SENCNTR = 4
    _SBLCNTR = 5
    _ACCEL = 7
    _DECEL = 8
    _DOUT = 9
    _DSET = 10
    _DRES = 11
    _HOME = 13
    _ESTOP = 14
    _MGO = 15
    _MSTOP = 16
    _MPOSREL = 17
    _NXTPOS = 18
    _NXTPOSR = 19
    _NXTACC = 20
    _NXTDEC = 21
    _BOOL = 22
    _NXTVEL = 23
    _CANSEND = 24
    _RCOUT = 26
    _EESAV = 27
    _BIND = 28
End Enum

Public Enum JoystickPositionType As Integer
    JoysticX = 0
    JoysticY = 1
    Rudder = 2
    Throttle = 3
End Enum

''' <summary>
''' Black here and Off below are 0, so a newly declared variable of either type starts as Black or
''' Off.
''' </summary>
Public Enum LedColors As Integer
    Black = 0
    Red = 1
    Green = 2
End Enum

Public Enum LedStates As Integer
    Off = 0
    [On] = 1
End Enum
