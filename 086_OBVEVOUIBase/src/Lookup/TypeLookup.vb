Namespace Lookup
''' <summary>
''' Lookup is the first member, so an unset TypeLookup equals Lookup.
''' </summary>
Public Enum TypeLookup
    Lookup
	''' <summary>
	''' Легкая версия фильтра - без вкладок. колонки выбираются при сохранении. новые фильтра не создаются
	''' </summary>
	''' <remarks></remarks>
	LightLookup
	''' <summary>
	''' Новый контрагент. нужен при создании портфеля. позволяет сохранить контрагента по переданному в форму фильтру
	''' </summary>
	''' <remarks></remarks>
	NewCounterparty
End Enum
End Namespace
