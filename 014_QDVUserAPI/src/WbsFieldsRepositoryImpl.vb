Imports System.Collections.Generic
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.Fields
Imports System.Linq

''' <summary>
''' Adapter that exposes the estimate's internal WBS fields repository through
''' IWbsFieldsRepository. Every member forwards to that repository and adds no state of its own.
''' </summary>
Friend Class WbsFieldsRepositoryImpl
    Implements IWbsFieldsRepository

    Private ReadOnly underlyingEstimate As QDAPI.Estimate
    ''' <summary>
    ''' This is re-read from the estimate on every access rather than cached. Each call
    ''' therefore reaches whichever repository the estimate holds at that moment.
    ''' </summary>
    Private ReadOnly Property underlyingRepository As QDAPI.WbsFieldsRepository
        Get
            Return underlyingEstimate.WbsFieldsRepository
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance of the <see cref="WbsFieldsRepositoryImpl"/> class.
    ''' </summary>
    ''' <param name="underlyingEstimate">The underlying estimate.</param>
    ''' <exception cref="System.ArgumentNullException"><paramref name="underlyingEstimate"/> is <c>null</c>.</exception>
    Public Sub New(underlyingEstimate As QDAPI.Estimate)

        ' Checked here so that underlyingRepository can dereference the estimate later without
        ' a null test.
        If underlyingEstimate Is Nothing Then
            Throw New ArgumentNullException("underlyingEstimate")
        End If

        Me.underlyingEstimate = underlyingEstimate

    End Sub

#Region "IWbsFieldsRepository Members"

    Sub Reload() Implements IWbsFieldsRepository.Reload

        underlyingRepository.Reload()

    End Sub


    ''' <summary>
    ''' The internal repository only accepts its own QDAPI.WbsField type, so interface instances
    ''' from any other implementation are rejected here.
    ''' </summary>
    Private Function CastToWbsFieldOrThrow([field] As IWbsField) As QDAPI.WbsField

        Dim qdvField As QDAPI.WbsField = TryCast([field], QDAPI.WbsField)

        ' TypeOf on Nothing is False, so a null field also lands in this branch. It throws
        ' NotSupportedException, not ArgumentNullException.
        If TypeOf [field] IsNot QDAPI.WbsField Then

            Throw New NotSupportedException("The implementation of the 'field' parameter must be of type 'QDAPI.WbsField'.")

        End If

        Return qdvField

    End Function

    ''' <summary>
    ''' Adds a field to the WBS fields repository.
    ''' </summary>
    ''' <param name="field">The field definition.</param>
    Sub AddField([field] As IWbsField) Implements IWbsFieldsRepository.AddField

        Dim qdvField As QDAPI.WbsField = CastToWbsFieldOrThrow([field])

        ' AddField, UpdateField, DeleteField and UpdateWithChangedMnemonics all pass the same
        ' "Admin" argument. Keep them consistent when changing one.
        underlyingRepository.AddField(qdvField, "Admin")

    End Sub

    ''' <summary>
    ''' Updates an existing field.
    ''' </summary>
    ''' <param name="field">The field to update.</param>
    ''' <param name="onlyFormatting">if set to <c>true</c> [only formatting].</param>
    Sub UpdateField([field] As IWbsField, onlyFormatting As Boolean) Implements IWbsFieldsRepository.UpdateField

        Dim qdvField As QDAPI.WbsField = CastToWbsFieldOrThrow([field])

        ' A full update must run before the formatting update, so that the formatting pass
        ' sees the new definition.
        If Not onlyFormatting Then

            underlyingRepository.UpdateField(qdvField, "Admin", QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.UpdateField)

        End If

        ' This runs in both cases, so a full update always results in two calls. This overload
        ' takes no "Admin" argument.
        underlyingRepository.UpdateField(qdvField, QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.UpdateFormatting)

    End Sub

    ''' <summary>
    ''' Deletes a field.
    ''' </summary>
    ''' <param name="fieldNumericID">The field numeric identifier.</param>
    Sub DeleteField(fieldNumericID As Integer) Implements IWbsFieldsRepository.DeleteField

        underlyingRepository.DeleteField(fieldNumericID, "Admin")

    End Sub

    ''' <summary>
    ''' Repaints the WBS with pending changes done to fields.
    ''' </summary>
    Sub RepaintWbsWithChanges() Implements IWbsFieldsRepository.RepaintWbsWithChanges

        underlyingRepository.RepaintWbsWithChanges()

    End Sub

    ''' <summary>
    ''' Sets the field allowed contexts with the default definition as in other legacy versions.
    ''' </summary>
    ''' <param name="field">The field.</param>
    Sub SetFieldDefaultAllowedContexts([field] As IWbsField) Implements IWbsFieldsRepository.SetFieldDefaultAllowedContexts

        Dim qdvField As QDAPI.WbsField = CastToWbsFieldOrThrow([field])

        underlyingRepository.SetFieldDefaultAllowedContexts(qdvField)

    End Sub

    ''' <summary>
    ''' Sets the field default name and subheader with the default definition as in other legacy versions.
    ''' </summary>
    ''' <param name="field">The field.</param>
    ''' <param name="availableFields">The available fields.</param>
    ''' <param name="multiLang">if set to <c>true</c> [multi langage].</param>
    Sub SetFieldDefaultNameAndSubheader([field] As IWbsField, availableFields As IEnumerable(Of IWbsField), multiLang As Boolean) Implements IWbsFieldsRepository.SetFieldDefaultNameAndSubheader

        Dim qdvField As QDAPI.WbsField = CastToWbsFieldOrThrow([field])

        'Using a LINQ cast instead of a direct cast here, to avoid exceptions if the availableFields reference is cast from an empty list.
        Dim qdvAvailableFields As IEnumerable(Of QDAPI.WbsField) = availableFields.Cast(Of QDAPI.WbsField)()

        ' Enumerable.Cast throws ArgumentNullException at once for a null availableFields. It
        ' is deferred otherwise, so an element that is not a QDAPI.WbsField throws
        ' InvalidCastException only when the repository enumerates it, inside this call.
        underlyingRepository.SetFieldDefaultNameAndSubheader(qdvField, qdvAvailableFields, multiLang)

    End Sub

    ''' <summary>
    ''' Imports a WBS fields repository from a saved estimate file and/or off-line WBS module.
    ''' </summary>
    ''' <param name="sourceRepository">The imported repository reference.</param>
    Sub ImportWbsFieldsFromRepository(sourceRepository As IWbsFieldsRepository) Implements IWbsFieldsRepository.ImportWbsFieldsFromRepository

        ' DirectCast is used here instead of CastToWbsFieldOrThrow. A source of another
        ' implementation throws InvalidCastException, while Nothing passes through unchanged
        ' as Nothing.
        Dim qdvSourceRepository As QDAPI.WbsFieldsRepository = DirectCast(sourceRepository, QDAPI.WbsFieldsRepository)

        underlyingRepository.ImportWbsFieldsFromRepository(qdvSourceRepository)

    End Sub

    ''' <summary>
    ''' Gets all visible and hidden fields in the underlying repository.
    ''' </summary>
    ''' <value>The field definitions.</value>
    Public Function GetAllFields() As IEnumerable(Of IWbsField) Implements IWbsFieldsRepository.GetAllFields

        Return underlyingRepository.GetAllFields()

    End Function

    ''' <summary>
    ''' Gets the visible fields in the underlying repository.
    ''' </summary>
    ''' <value>The field definitions.</value>
    Public Function GetFields() As IEnumerable(Of IWbsField) Implements IWbsFieldsRepository.GetFields

        Return underlyingRepository.GetFields()

    End Function

    ''' <summary>
    ''' Gets a field by its numeric ID.
    ''' </summary>
    ''' <param name="fieldNumericID">The field numeric ID.</param>
    ''' <returns>The field definition.</returns>
    Public Function GetField(fieldNumericID As Integer) As IWbsField Implements IWbsFieldsRepository.GetField

        Return underlyingRepository.GetField(fieldNumericID)

    End Function

    ''' <summary>
    ''' Gets a field by its mnemonic.
    ''' </summary>
    ''' <param name="mnemonic">The field mnemonic.</param>
    ''' <returns>The field definition or <c>null</c> if not found.</returns>
    Public Function GetFieldByMnemonic(mnemonic As String) As IWbsField Implements IWbsFieldsRepository.GetFieldByMnemonic

        Return underlyingRepository.GetFieldByMnemonic(mnemonic)

    End Function

    ''' <summary>
    ''' Called when the end user has changed WBS field definitions in order 
    ''' to re-map formulae and mnemonic-dependent formatting options to the new mnemonics.
    ''' </summary>
    ''' <remarks>The dictionary has as its keys the previous mnemonics and as its value the new ones.</remarks>
    Public Function UpdateWithChangedMnemonics(changedMenmonics As IDictionary(Of String, String)) As Boolean Implements IWbsFieldsRepository.UpdateWithChangedMnemonics

        ' Keys are the old mnemonics and values the new ones. The Boolean from the repository
        ' is returned unchanged, and the third argument is always False from this API.
        Return underlyingRepository.UpdateWithChangedMnemonics(changedMenmonics, "Admin", False)

    End Function

    ''' <summary>
    ''' Creates a new instance of a WBS field, including a method to initialize 
    ''' the custom field direct access API.
    ''' </summary>
    ''' <param name="fieldKind">The field kind.</param>
    ''' <param name="mnemonic">The mnemonic.</param>
    ''' <returns>The new WBS field instance.</returns>
    Public Function CreateFieldInstance(fieldKind As WbsFieldKind, mnemonic As String) As IWbsField Implements IWbsFieldsRepository.CreateFieldInstance

        Return underlyingRepository.CreateFieldInstance(fieldKind, mnemonic)

    End Function

    ''' <summary>
    ''' Determines if a column is visible or not depending if 
    ''' the WBS hierarchy has more than one level set in the WBS title row.
    ''' </summary>
    ''' <param name="field">The field.</param>
    ''' <returns><c>true</c> if visible, <c>false</c> otherwise.</returns>
    Public Function IsColumnVisible([field] As IWbsField) As Boolean Implements IWbsFieldsRepository.IsColumnVisible

        Dim qdvField As QDAPI.WbsField = CastToWbsFieldOrThrow([field])

        Return underlyingRepository.IsColumnVisible(qdvField)

    End Function

    ''' <summary>
    ''' Method used to determine if a column of the specified type should be visible or read-only 
    ''' in the WBS table in the legacy code.
    ''' </summary>
    ''' <remarks>
    ''' By default, this method will use legacy metadata. Any custom fields will be visible and editable.
    ''' </remarks>
    ''' <param name="field">The field.</param>
    ''' <returns><c>true</c> if permission, <c>false</c> otherwise.</returns>
    Public Function IsFieldAvailableToAdmin(field As IWbsField) As Boolean Implements IWbsFieldsRepository.IsFieldAvailableToAdmin

        Dim qdvField As QDAPI.WbsField = CastToWbsFieldOrThrow(field)

        Return underlyingRepository.IsFieldAvailableToAdmin(qdvField)

    End Function

    ''' <summary>
    ''' Gets the referenced field of progress field.
    ''' </summary>
    ''' <param name="progressField">The progress field.</param>
    ''' <returns>The referenced field.</returns>
    Public Function GetReferencedFieldOfProgressField(progressField As IWbsField) As IWbsField Implements IWbsFieldsRepository.GetReferencedFieldOfProgressField

        Dim qdvField As QDAPI.WbsField = CastToWbsFieldOrThrow(progressField)

        Return underlyingRepository.GetReferencedFieldOfProgressField(qdvField)

    End Function

    ''' <summary>
    ''' Call to evaluate a localized formula (i.e. with the proper decimal point according to culture).
    ''' </summary>
    ''' <param name="formula">The input formula.</param>
    ''' <returns>The evaluated number for the localized formula as string or an error message if it could not be evaluated.</returns>
    Public Function EvaluateLocalizedFormula(formula As String) As String Implements IWbsFieldsRepository.EvaluateLocalizedFormula

        Return underlyingRepository.EvaluateLocalizedFormula(formula)

    End Function

    ''' <summary>
    ''' Forwarded on each access, so callers get the validator of the current underlying
    ''' repository.
    ''' </summary>
    Public ReadOnly Property Validator As IWbsFieldValidator Implements IWbsFieldsRepository.Validator
        Get
            Return underlyingRepository.Validator
        End Get
    End Property


    Public ReadOnly Property ReservedVirtualFields As IEnumerable(Of IWbsField) Implements IWbsFieldsRepository.ReservedVirtualFields
        Get
            Return underlyingRepository.ReservedVirtualFields
        End Get
    End Property

#End Region

End Class
