Option Strict Off
Option Explicit On
''' <summary>
''' Supplies fixed integer identifiers for commands, menus, toolbars, context menus and icon sets,
''' so that the bar that raises a command and the handler that acts on it agree on one number. As
''' Public constants of a Module, they are reachable by bare name from code that imports this
''' namespace. Command identifiers must stay distinct, because a handler can tell commands apart
''' only by this number. Several related groups use consecutive values, so their ranges and offsets
''' carry meaning.
''' </summary>
Module resource
	Public Const ID_FILE_MRU_FILE1 As Integer = 57616
	Public Const XTP_ID_FILE_MRU As Integer = 35003
	Public Const IDR_CONTEXTMENUS As Integer = 1123
	Public Const IDR_MENUBAR As Integer = 1
	Public Const IDR_STANDARD As Integer = 8021
	Public Const IDR_SUBPAGESICONS As Integer = 1130
	Public Const IDR_TELETEXTICONS As Integer = 1129
	''' <summary>
	''' The alignment values are 1068 for left, 1069 for center and 1070 for right, so ordering by
	''' value differs from the order declared here.
	''' </summary>
	Public Const ID_ALIGNTEXT_ALIGNLEFT As Integer = 1068
	Public Const ID_ALIGNTEXT_ALIGNRIGHT As Integer = 1070
	Public Const ID_ALIGNTEXT_CENTER As Integer = 1069
	Public Const ID_APP_ABOUT As Integer = 57664
	''' <summary>
	''' The case values are 1065 for upper, 1066 for lower and 1067 for proper.
	''' </summary>
	Public Const ID_CHANGECASE_LOWERCASE As Integer = 1066
	Public Const ID_CHANGECASE_PROPERCASE As Integer = 1067
	Public Const ID_CHANGECASE_UPPERCASE As Integer = 1065
	''' <summary>
	''' ID_CLEARFROMCURSOR (1063) and ID_ROW_CLEARFROMCURSOR (1134) are separate numbers, so a
	''' handler matching one misses a control carrying the other. The same holds for ID_INSERTTEXT
	''' (1038) and ID_EDIT_INSERTTEXT (1133), and for ID_HELP_ABOUT (1053) and ID_APP_ABOUT (57664).
	''' </summary>
	Public Const ID_CLEARFROMCURSOR As Integer = 1063
	Public Const ID_CONTEXTMENUDRAW As Integer = 1125
	Public Const ID_CONTEXTMENUSUBPAGES As Integer = 1124
	Public Const ID_CONTEXTMENUTELETEXTCODES As Integer = 1122
	''' <summary>
	''' The base drawing tools take 1108 to 1112 for pixel, line, rectangle, circle and fill area.
	''' Each MORE variant is 7 higher, except fill area, whose variant is 8 higher (1112 to 1120),
	''' and text appears only as a MORE variant, at 1119.
	''' </summary>
	Public Const ID_DRAW_CIRCLE As Integer = 1111
	Public Const ID_DRAW_CIRCLEMORE As Integer = 1118
	Public Const ID_DRAW_FILLAREA As Integer = 1112
	Public Const ID_DRAW_FILLAREAMORE As Integer = 1120
	Public Const ID_DRAW_LINE As Integer = 1109
	Public Const ID_DRAW_LINEMORE As Integer = 1116
	Public Const ID_DRAW_PIXEL As Integer = 1108
	Public Const ID_DRAW_PIXELMORE As Integer = 1115
	Public Const ID_DRAW_RECTANGLE As Integer = 1110
	Public Const ID_DRAW_RECTANGLEMORE As Integer = 1117
	Public Const ID_DRAW_TEXTMORE As Integer = 1119
	Public Const ID_EDIT_ALIGNTEXT As Integer = 1040
	Public Const ID_EDIT_CHANGECASE As Integer = 1039
	Public Const ID_EDIT_COPY As Integer = 57634
	Public Const ID_EDIT_CUT As Integer = 57635
	Public Const ID_EDIT_DELETE As Integer = 1033
	Public Const ID_EDIT_FASTEXTFLOF As Integer = 1035
	Public Const ID_EDIT_INSERTTEXT As Integer = 1133
	Public Const ID_EDIT_MOSAICS As Integer = 1042
	Public Const ID_EDIT_PASTE As Integer = 57637
	Public Const ID_EDIT_REDO As Integer = 1032
	Public Const ID_EDIT_REMOVECONTROLCODES As Integer = 1041
	Public Const ID_EDIT_ROW As Integer = 1037
	Public Const ID_EDIT_SELECTALL As Integer = 1034
	Public Const ID_EDIT_SUBPAGE As Integer = 1036
	Public Const ID_EDIT_UNDO As Integer = 57643
	Public Const ID_FILES_EXPORTTOANIMATEDGIF As Integer = 1135
	Public Const ID_FILE_CLOSE As Integer = 57602
	Public Const ID_FILE_EXIT As Integer = 1132
	Public Const ID_FILE_EXPORTTOEDITTF As Integer = 1028
	Public Const ID_FILE_EXPORTTOFTP As Integer = 1030
	Public Const ID_FILE_EXPORTTOIMAGE As Integer = 1029
	Public Const ID_FILE_IMPORTIMAGE As Integer = 1026
	Public Const ID_FILE_IMPORTPAGESFROMT As Integer = 1021
	Public Const ID_FILE_IMPORTWEBCAMIMAGES As Integer = 1027
	Public Const ID_FILE_NEW As Integer = 57600
	Public Const ID_FILE_OPEN As Integer = 57601
	Public Const ID_FILE_PRINT As Integer = 57607
	Public Const ID_FILE_PRINTPREVIEW As Integer = 1031
	Public Const ID_FILE_RECENTFILES As Integer = 1128
	Public Const ID_FILE_SAVE As Integer = 57603
	Public Const ID_FILE_SAVE_AS As Integer = 57604
	Public Const ID_HELP_ABOUT As Integer = 1053
	Public Const ID_HELP_VIEWHELP As Integer = 1054
	Public Const ID_INSERTTEXT As Integer = 1038
	Public Const ID_INSERTTEXT_CURRENTSUBPAGE As Integer = 1064
	''' <summary>
	''' The mosaic moves are 1071 for left, 1072 for up, 1073 for right and 1074 for down, with
	''' invert following at 1075.
	''' </summary>
	Public Const ID_MOSAICS_INVERT As Integer = 1075
	Public Const ID_MOSAICS_MOVEDOWN As Integer = 1074
	Public Const ID_MOSAICS_MOVELEFT As Integer = 1071
	Public Const ID_MOSAICS_MOVERIGHT As Integer = 1073
	Public Const ID_MOSAICS_MOVEUP As Integer = 1072
	Public Const ID_ROW_CLEAR As Integer = 1062
	Public Const ID_ROW_CLEARFROMCURSOR As Integer = 1134
	Public Const ID_ROW_DELETE As Integer = 1061
	Public Const ID_ROW_INSERT As Integer = 1060
	Public Const ID_SUBPAGES_DELETE As Integer = 1044
	Public Const ID_SUBPAGES_INSERT As Integer = 1043
	''' <summary>
	''' Subpage move up and move down (1058, 1059) follow previous and next (1056, 1057), and the
	''' row insert, delete and clear values continue at 1060 to 1062.
	''' </summary>
	Public Const ID_SUBPAGES_MOVEDOWN As Integer = 1059
	Public Const ID_SUBPAGES_MOVEUP As Integer = 1058
	Public Const ID_SUBPAGES_NET As Integer = 1131
	Public Const ID_SUBPAGES_NEXT As Integer = 1057
	Public Const ID_SUBPAGES_PREVIOUS As Integer = 1056
	Public Const ID_SUBPAGES_PROPERTIES As Integer = 1055
	''' <summary>
	''' The alpha colours run 1076 to 1083 in the order black, red, green, yellow, blue, magenta,
	''' cyan, white. The value minus ID_TT_ALPHABLACK therefore gives a colour's place, for example
	''' blue: 1080 − 1076 = 4.
	''' </summary>
	Public Const ID_TT_ALPHABLACK As Integer = 1076
	Public Const ID_TT_ALPHABLUE As Integer = 1080
	Public Const ID_TT_ALPHACYAN As Integer = 1082
	Public Const ID_TT_ALPHAGREEN As Integer = 1078
	Public Const ID_TT_ALPHAMAGENTA As Integer = 1081
	Public Const ID_TT_ALPHARED As Integer = 1077
	Public Const ID_TT_ALPHAWHITE As Integer = 1083
	Public Const ID_TT_ALPHAYELLOW As Integer = 1079
	Public Const ID_TT_BLACKBACKGROUND As Integer = 1104
	Public Const ID_TT_CONCEAL As Integer = 1101
	Public Const ID_TT_CONTIGUOUSMOSAICGRAPHICS As Integer = 1102
	Public Const ID_TT_DOUBLEHEIGHT As Integer = 1100
	Public Const ID_TT_ENDBOX As Integer = 1096
	Public Const ID_TT_FLASH As Integer = 1093
	Public Const ID_TT_HOLDMOSAICS As Integer = 1106
	''' <summary>
	''' The mosaic colours start at 1084 but skip 1089. Offsets from ID_TT_MOSAICSBLACK are 0 to 4
	''' for black to blue and 6 to 8 for magenta to white, so magenta gives 1090 − 1084 = 6, not the
	''' 5 of its alpha counterpart.
	''' </summary>
	Public Const ID_TT_MOSAICSBLACK As Integer = 1084
	Public Const ID_TT_MOSAICSBLUE As Integer = 1088
	Public Const ID_TT_MOSAICSCYAN As Integer = 1091
	Public Const ID_TT_MOSAICSGREEN As Integer = 1086
	Public Const ID_TT_MOSAICSMAGENTA As Integer = 1090
	Public Const ID_TT_MOSAICSRED As Integer = 1085
	Public Const ID_TT_MOSAICSWHITE As Integer = 1092
	Public Const ID_TT_MOSAICSYELLOW As Integer = 1087
	Public Const ID_TT_NEWBACKGROUND As Integer = 1105
	Public Const ID_TT_NORMALSIZE As Integer = 1099
	Public Const ID_TT_RELEASEMOSAICS As Integer = 1107
	Public Const ID_TT_SEPARATEDMOSAICGRAPHICS As Integer = 1103
	Public Const ID_TT_STARTBOX As Integer = 1095
	Public Const ID_TT_STEADY As Integer = 1094
	Public Const ID_VIEW_ALLOWBLACKFLOF As Integer = 1049
	Public Const ID_VIEW_BOXEDTEXT As Integer = 1046
	Public Const ID_VIEW_CONTROLCODES As Integer = 1047
	Public Const ID_VIEW_GRIDLINES As Integer = 1050
	Public Const ID_VIEW_HIDDENTEXT As Integer = 1045
	Public Const ID_VIEW_PREVIEW As Integer = 1051
	Public Const ID_VIEW_SCANLINES As Integer = 1048
	Public Const ID_VIEW_STATUS_BAR As Integer = 59393
	Public Const ID_WINDOW_ARRANGE As Integer = 57649
	
End Module
