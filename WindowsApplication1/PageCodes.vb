''' <summary>
''' Assigns each page a fixed integer from 0 to 10, starting with the main page.
''' </summary>
Enum PageCodes
	PAGE_MAIN = 0
	PAGE_ADDSONG = 1
	PAGE_ADDMESSAGE = 2
	PAGE_REMSONG = 3
	PAGE_REMMESSAGE = 4
	PAGE_ORDERMUSIC = 5
	PAGE_ORDERMESSAGE = 6
	PAGE_SCRIPTGEN = 7
    PAGE_RECORDMESSAGE = 8
    PAGE_SUCCESS = 9
    PAGE_ERROR = 10

End Enum
