' Active is 0, Passive is 1 and SFTP is 2, bound to EnumTypeConverter.
Imports System.ComponentModel

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum eFtpDataConnectionType
	Active
	Passive
	SFTP
End Enum
