' Holds enums for dialog answers, a main-thread object kind and translation languages. Only
' eTranslation is bound to EnumTypeConverter.
Imports System.ComponentModel

Public Enum eDialogSinglePlayerAnswer
  Button_1
  Button_2
  NoAnswer
End Enum

Public Enum eMainThreadObjectType
  None
End Enum


<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eTranslation
  Afrikaans
  Albanian
  Arabic
  Armenian
  Azerbaijani
  Basque
  Belarusian
  Bengali
  Bulgarian
  Catalan
  Chinese
  Croatian
  Czech
  Danish
  Dutch
  English
  Esperanto
  Estonian
  ''' <summary>
  ''' Estonian counts to 17 and Filipino jumps to 19, so 18 has no name.
  ''' </summary>
  Filipino = 19
  Finnish
  French
  Galician
  German
  Georgian
  Greek
  Haitian_Creole
  Hebrew
  Hindi
  Hungarian
  Icelandic
  Indonesian
  Irish
  Italian
  Japanese
  Korean
  Lao
  Latin
  Latvian
  Lithuanian
  Macedonian
  Malay
  Maltese
  Norwegian
  Persian
  Polish
  Portuguese
  Romanian
  Russian
  Serbian
  ''' <summary>
  ''' Serbian is 49 and Slovak jumps to 51, leaving 50 unnamed. Counting on from here, Yiddish ends
  ''' at 64.
  ''' </summary>
  Slovak = 51
  Slovenian
  Spanish
  Swahili
  Swedish
  Tamil
  Telugu
  Thai
  Turkish
  Ukrainian
  Urdu
  Vietnamese
  Welsh
  Yiddish
End Enum
