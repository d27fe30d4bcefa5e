' Settings through Chatbot_Option take 0 to 4. WindowSize jumps to 8, and AdminProfile follows as
' 9.
Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eDatStore_Collection
  Settings
  Player
  Item
  TimeTable
  Chatbot_Option
  WindowSize = 8
  AdminProfile
End Enum
