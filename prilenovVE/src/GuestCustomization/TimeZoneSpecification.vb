' Keeps a fixed, process-wide catalogue of time zones and lets callers fetch the whole catalogue
' or look up one entry by name or by index. Each entry pairs a name, a display string and an
' integer index. The catalogue lives in one shared list that is built on the first call to any of
' the three public lookup functions. Each lookup checks the list for Nothing and fills it through
' InitializeClass before reading it. Entries expose only read-only properties, so the shared
' instances can be handed out directly without callers being able to change them.
Namespace GuestCustomization 
 
    Public Class TimeZoneSpecification

#Region "Variables"

        ''' <summary>
        ''' Value matched by GetTimeZone(Integer); only the constructor assigns it, so it never
        ''' changes afterwards.
        ''' </summary>
        Private m_Index As Integer
        ''' <summary>
        ''' Key matched by GetTimeZone(String); each name in the built-in list appears once, so the
        ''' first match found is the only match.
        ''' </summary>
        Private m_Name As String
        ''' <summary>
        ''' Text for display that starts with the GMT offset in parentheses, such as "(GMT+05:30)";
        ''' nothing in the class parses or sorts by it.
        ''' </summary>
        Private m_DisplayName As String

        ''' <summary>
        ''' Shared by every caller and built lazily: it is Nothing until the first lookup, and after
        ''' that this class never replaces or modifies it.
        ''' </summary>
        Private Shared m_TimeZoneList As List(Of TimeZoneSpecification)
#End Region

#Region "Methods"
        ''' <summary>
        ''' Returns a new array copied from the shared list, so a caller that reorders or overwrites
        ''' array slots leaves the catalogue intact, although the elements are the same shared
        ''' instances. The order is the order written in InitializeClass. That order runs from GMT
        ''' eastward to GMT+13 and then westward from GMT-01 to GMT-12, not by Index.
        ''' </summary>
        Public Shared Function GetTimeZones() As TimeZoneSpecification()

            ' The list must exist before ToArray is called; on the first call it is still Nothing,
            ' and reading it would throw a NullReferenceException.
            If (m_TimeZoneList Is Nothing) Then
                InitializeClass()
            End If

            Return m_TimeZoneList.ToArray
        End Function

        ''' <summary>
        ''' Linear search on Name using the VB = operator, so whether letter case matters follows
        ''' the project's Option Compare setting. Returns Nothing when no entry matches, so callers
        ''' must test the result. For example, "Tokyo Standard Time" yields the entry whose Index is
        ''' 235, while "Tokyo" yields Nothing.
        ''' </summary>
        Public Shared Function GetTimeZone(ByVal name As String) As TimeZoneSpecification
            Dim returnItem As TimeZoneSpecification = Nothing

            'Initialize the list
            If (m_TimeZoneList Is Nothing) Then
                InitializeClass()
            End If

            ' Exit For stops at the first hit; because the built-in names are unique, the result
            ' does not depend on list order.
            For Each item As TimeZoneSpecification In m_TimeZoneList
                If (item.Name = name) Then
                    returnItem = item
                    Exit For
                End If
            Next

            Return returnItem
        End Function

        ''' <summary>
        ''' Same scan as the name overload but keyed on Index. Indexes in the list are unique but
        ''' not contiguous, so gaps return Nothing: 4 finds "Pacific Standard Time", while 5 matches
        ''' no entry.
        ''' </summary>
        Public Shared Function GetTimeZone(ByVal tzIndex As Integer) As TimeZoneSpecification
            Dim returnItem As TimeZoneSpecification = Nothing

            'Initialize the list
            If (m_TimeZoneList Is Nothing) Then
                InitializeClass()
            End If

            ' Because the list is ordered by offset rather than by Index, the walk can be long;
            ' index 0 belongs to the last entry, so looking it up visits every item.
            For Each item As TimeZoneSpecification In m_TimeZoneList
                If (item.Index = tzIndex) Then
                    returnItem = item
                    Exit For
                End If
            Next

            Return returnItem
        End Function

        ''' <summary>
        ''' Builds the whole catalogue in one statement and assigns it to the shared field. Callers
        ''' invoke it only when the field is Nothing. Calling it again would replace the list with
        ''' fresh instances, so entries handed out earlier would no longer be the same references as
        ''' those in the list.
        ''' </summary>
        Private Shared Sub InitializeClass()

            ' Each entry is written as name, display name, index; swapping the two strings would
            ' make GetTimeZone(String) search display texts instead. A new zone needs a name and
            ' an Index not already used here, since both lookups return only the first match.
            m_TimeZoneList = New List(Of TimeZoneSpecification) From _
               {New TimeZoneSpecification("Greenwich Standard Time", "(GMT) Casablanca, Monrovia", 90), _
                  New TimeZoneSpecification("GMT Standard Time", "(GMT) Greenwich Mean Time : Dublin, Edinburgh, Lisbon, London", 85), _
                  New TimeZoneSpecification("W. Europe Standard Time", "(GMT+01:00) Amsterdam, Berlin, Bern, Rome, Stockholm, Vienna", 110), _
                  New TimeZoneSpecification("Central Europe Standard Time", "(GMT+01:00) Belgrade, Bratislava, Budapest, Ljubljana, Prague", 95), _
                  New TimeZoneSpecification("Romance Standard Time", "(GMT+01:00) Brussels, Copenhagen, Madrid, Paris", 105), _
                  New TimeZoneSpecification("Central European Standard Time", "(GMT+01:00) Sarajevo, Skopje, Warsaw, Zagreb", 100), _
                  New TimeZoneSpecification("W. Central Africa Standard Time", "(GMT+01:00) West Central Africa", 113), _
                  New TimeZoneSpecification("GTB Standard Time", "(GMT+02:00) Athens, Istanbul, Minsk", 130), _
                  New TimeZoneSpecification("E. Europe Standard Time", "(GMT+02:00) Bucharest", 115), _
                  New TimeZoneSpecification("Egypt Standard Time", "(GMT+02:00) Cairo", 120), _
                  New TimeZoneSpecification("South Africa Standard Time", "(GMT+02:00) Harare, Pretoria", 140), _
                  New TimeZoneSpecification("FLE Standard Time", "(GMT+02:00) Helsinki, Kyiv, Riga, Sofia, Tallinn, Vilnius", 125), _
                  New TimeZoneSpecification("Israel Standard Time", "(GMT+02:00) Jerusalem", 135), _
                  New TimeZoneSpecification("Arabic Standard Time", "(GMT+03:00) Baghdad", 158), _
                  New TimeZoneSpecification("Arab Standard Time", "(GMT+03:00) Kuwait, Riyadh", 150), _
                  New TimeZoneSpecification("Russian Standard Time", "(GMT+03:00) Moscow, St. Petersburg, Volgograd", 145), _
                  New TimeZoneSpecification("E. Africa Standard Time", "(GMT+03:00) Nairobi", 155), _
                  New TimeZoneSpecification("Iran Standard Time", "(GMT+03:30) Tehran", 160), _
                  New TimeZoneSpecification("Arabian Standard Time", "(GMT+04:00) Abu Dhabi, Muscat", 165), _
                  New TimeZoneSpecification("Caucasus Standard Time", "(GMT+04:00) Baku, Tbilisi, Yerevan", 170), _
                  New TimeZoneSpecification("Afghanistan Standard Time", "(GMT+04:30) Kabul", 175), _
                  New TimeZoneSpecification("Ekaterinburg Standard Time", "(GMT+05:00) Ekaterinburg", 180), _
                  New TimeZoneSpecification("West Asia Standard Time", "(GMT+05:00) Islamabad, Karachi, Tashkent", 185), _
                  New TimeZoneSpecification("India Standard Time", "(GMT+05:30) Chennai, Kolkata, Mumbai, New Delhi", 190), _
                  New TimeZoneSpecification("Nepal Standard Time", "(GMT+05:45) Kathmandu", 193), _
                  New TimeZoneSpecification("N. Central Asia Standard Time", "(GMT+06:00) Almaty, Novosibirsk", 201), _
                  New TimeZoneSpecification("Central Asia Standard Time", "(GMT+06:00) Astana, Dhaka", 195), _
                  New TimeZoneSpecification("Sri Lanka Standard Time", "(GMT+06:00) Sri Jayawardenepura", 200), _
                  New TimeZoneSpecification("Myanmar Standard Time", "(GMT+06:30) Rangoon", 203), _
                  New TimeZoneSpecification("SE Asia Standard Time", "(GMT+07:00) Bangkok, Hanoi, Jakarta", 205), _
                  New TimeZoneSpecification("North Asia Standard Time", "(GMT+07:00) Krasnoyarsk", 207), _
                  New TimeZoneSpecification("China Standard Time", "(GMT+08:00) Beijing, Chongqing, Hong Kong, Urumqi", 210), _
                  New TimeZoneSpecification("North Asia East Standard Time", "(GMT+08:00) Irkutsk, Ulaan Bataar", 227), _
                  New TimeZoneSpecification("Singapore Standard Time", "(GMT+08:00) Kuala Lumpur, Singapore", 215), _
                  New TimeZoneSpecification("W. Australia Standard Time", "(GMT+08:00) Perth", 225), _
                  New TimeZoneSpecification("Taipei Standard Time", "(GMT+08:00) Taipei", 220), _
                  New TimeZoneSpecification("Tokyo Standard Time", "(GMT+09:00) Osaka, Sapporo, Tokyo", 235), _
                  New TimeZoneSpecification("Korea Standard Time", "(GMT+09:00) Seoul", 230), _
                  New TimeZoneSpecification("Yakutsk Standard Time", "(GMT+09:00) Yakutsk", 240), _
                  New TimeZoneSpecification("Cen. Australia Standard Time", "(GMT+09:30) Adelaide", 250), _
                  New TimeZoneSpecification("AUS Central Standard Time", "(GMT+09:30) Darwin", 245), _
                  New TimeZoneSpecification("E. Australia Standard Time", "(GMT+10:00) Brisbane", 260), _
                  New TimeZoneSpecification("AUS Eastern Standard Time", "(GMT+10:00) Canberra, Melbourne, Sydney", 255), _
                  New TimeZoneSpecification("West Pacific Standard Time", "(GMT+10:00) Guam, Port Moresby", 275), _
                  New TimeZoneSpecification("Tasmania Standard Time", "(GMT+10:00) Hobart", 265), _
                  New TimeZoneSpecification("Vladivostok Standard Time", "(GMT+10:00) Vladivostok", 270), _
                  New TimeZoneSpecification("Central Pacific Standard Time", "(GMT+11:00) Magadan, Solomon Is., New Caledonia", 280), _
                  New TimeZoneSpecification("New Zealand Standard Time", "(GMT+12:00) Auckland, Wellington", 290), _
                  New TimeZoneSpecification("Fiji Standard Time", "(GMT+12:00) Fiji, Kamchatka, Marshall Is.", 285), _
                  New TimeZoneSpecification("Tonga Standard Time", "(GMT+13:00) Nuku'alofa", 300), _
                  New TimeZoneSpecification("Azores Standard Time", "(GMT-01:00) Azores", 80), _
                  New TimeZoneSpecification("Cape Verde Standard Time", "(GMT-01:00) Cape Verde Is.", 83), _
                  New TimeZoneSpecification("Mid-Atlantic Standard Time", "(GMT-02:00) Mid-Atlantic", 75), _
                  New TimeZoneSpecification("E. South America Standard Time", "(GMT-03:00) Brasilia", 65), _
                  New TimeZoneSpecification("SA Eastern Standard Time", "(GMT-03:00) Buenos Aires, Georgetown", 70), _
                  New TimeZoneSpecification("Greenland Standard Time", "(GMT-03:00) Greenland", 73), _
                  New TimeZoneSpecification("Newfoundland Standard Time", "(GMT-03:30) Newfoundland", 60), _
                  New TimeZoneSpecification("Atlantic Standard Time", "(GMT-04:00) Atlantic Time (Canada)", 50), _
                  New TimeZoneSpecification("SA Western Standard Time", "(GMT-04:00) Caracas, La Paz", 55), _
                  New TimeZoneSpecification("Pacific SA Standard Time", "(GMT-04:00) Santiago", 56), _
                  New TimeZoneSpecification("SA Pacific Standard Time", "(GMT-05:00) Bogota, Lima, Quito", 45), _
                  New TimeZoneSpecification("Eastern Standard Time", "(GMT-05:00) Eastern Time (US and Canada)", 35), _
                  New TimeZoneSpecification("US Eastern Standard Time", "(GMT-05:00) Indiana (East)", 40), _
                  New TimeZoneSpecification("Central America Standard Time", "(GMT-06:00) Central America", 33), _
                  New TimeZoneSpecification("Central Standard Time", "(GMT-06:00) Central Time (US, Canada)", 20), _
                  New TimeZoneSpecification("Mexico Standard Time", "(GMT-06:00) Guadalajara, Mexico City, Monterrey - Old", 30), _
                  New TimeZoneSpecification("Canada Central Standard Time", "(GMT-06:00) Saskatchewan", 25), _
                  New TimeZoneSpecification("US Mountain Standard Time", "(GMT-07:00) Arizona", 15), _
                  New TimeZoneSpecification("Mexico Standard Time 2", "(GMT-07:00) Chihuahua, La Paz, Mazatlan - Old", 13), _
                  New TimeZoneSpecification("Mountain Standard Time", "(GMT-07:00) Mountain Time (US, Canada)", 10), _
                  New TimeZoneSpecification("Pacific Standard Time", "(GMT-08:00) Pacific Time (US, Canada), Tijuana", 4), _
                  New TimeZoneSpecification("Alaskan Standard Time", "(GMT-09:00) Alaska", 3), _
                  New TimeZoneSpecification("Hawaiian Standard Time", "(GMT-10:00) Hawaii", 2), _
                  New TimeZoneSpecification("Samoa Standard Time", "(GMT-11:00) Midway Island, Samoa", 1), _
                  New TimeZoneSpecification("Dateline Standard Time", "(GMT-12:00) International Date Line West", 0)}

        End Sub

#End Region

#Region "Constructor"
        ''' <summary>
        ''' Arguments come in the order name, display name, index, which differs from the field
        ''' order above. Instances built directly by callers are not added to the shared list, so
        ''' the lookups never find them.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal displayName As String, _
                       ByVal index As Integer)

            m_Index = index
            m_Name = name
            m_DisplayName = displayName

        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Gets the time zone Index Value.
        ''' </summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return m_Index
            End Get
        End Property
        ''' <summary>
        ''' Gets the time zone Name.
        ''' </summary>
        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property
        ''' <summary>
        ''' Gets the time zone DisplayName.
        ''' </summary>
        Public ReadOnly Property DisplayName() As String
            Get
                Return m_DisplayName
            End Get
        End Property
#End Region

    End Class

End Namespace 
