''' <summary>
''' Represents the calculation options of a specific estimate
''' </summary>
Public Interface ICalculationOptions

    ''' <summary>
    ''' Estimate to which applies this instance
    ''' </summary>
    ''' <value>A <see cref="IEstimate"/> instance</value>
    ''' <returns>A <see cref="IEstimate"/> instance</returns>
    ReadOnly Property Estimate As IEstimate

    ''' <summary>
    ''' Driving Wbs versus Boq option: If True, means that as soon as a WBS amount 
    ''' differs from the sum of all its direct or sub-items, this difference will be 
    ''' created as ('indexed item') in a way to make sure the WBS total (by task ID) 
    ''' amount will never be different from the sum of all direct or sub-items.
    ''' </summary>
    ''' <value>Boolean value</value>
    ''' <returns>Boolean value</returns>
    Property CompensateInWbs As Boolean

    ''' <summary>
    ''' Compensate immediately in Wbs or allow storage of invalid wbs values and compensate when computing the WBS sheet.
    ''' </summary>
    ''' <value>Boolean value</value>
    ''' <returns>Boolean value</returns>
    Property CompensateImmediatelyInWbs As Boolean

    ''' <summary>
    ''' If True, means that as soon as a WBS amount differs from the sum of its chappy 
    ''' sub-items, this difference will appear on the Minute in the 'TaskTotalPrice' 
    ''' column in a line specially created for this purpose.
    ''' </summary>
    ''' <value>Boolean value</value>
    ''' <returns>Boolean value</returns>
    Property CompensateInMinutes As Boolean

    ''' <summary>
    ''' If True, means that costs and selling prices will be (re)calculated each time a 
    ''' value in a Minute is modified or deleted. For instance, when the user modifies 
    ''' a quantity it could be interesting to automatically have the result of both the
    ''' cost total and the selling price updated.
    ''' </summary>
    ''' <value>Boolean value</value>
    ''' <returns>Boolean value</returns>
    Property CalculateAfterEditingInMinutes As Boolean

    ''' <summary>
    ''' If True, means that costs and selling prices will be (re)calculated each time one 
    ''' or several row(s) are inserted or deleted inside a Minute. For instance, when a 
    ''' nomenclature is inserted in a Minute.
    ''' </summary>
    ''' <value>Boolean value</value>
    ''' <returns>Boolean value</returns>
    Property CalculateAfterInsertDeleteRowsInMinutes As Boolean

    ''' <summary>
    ''' A separate setting from CalculateAfterEditingInMinutes and
    ''' CalculateAfterInsertDeleteRowsInMinutes. All three are read-write through this
    ''' interface.
    ''' </summary>
    Property CalculateAllAfterEveryChange As Boolean

    '      New in 01/2016 version

    ''' <summary>
    ''' Allow automatic refresh of the BOQ.
    ''' </summary>
    ''' <value>Boolean value</value>
    ''' <returns>Boolean value</returns>
    Property AlwaysCalculateBoq As Boolean

    ''' <summary>
    ''' Allow automatic load of the WBS sheet.
    ''' </summary>
    ''' <value>Boolean value</value>
    ''' <returns>Boolean value</returns>
    Property AlwaysLoadWbsSheet As Boolean

    ''' <summary>
    ''' Anomalies when no sub-level total = sum of sub-level sub-totals 
    ''' </summary>
    ''' <value>Boolean value</value>
    ''' <returns>Boolean value</returns>
    Property CheckForSumOfGroups As Boolean



    ''' <summary>
    ''' Refresh of overhead automatically
    ''' </summary>
    ''' <value>Boolean value; the default value is: TRUE</value>
    ''' <returns>Boolean value</returns>
    Property AutomaticallyRefreshOverhead As Boolean


    ''' <summary>
    ''' No automatic refresh of nomenclatures
    ''' </summary>
    ''' <value>Boolean value; the default value is: FALSE</value>
    ''' <returns>Boolean value</returns>
    Property NoAutomaticRefreshOfNomenclatures As Boolean

    ''' <summary>
    ''' Allow deletion of missing kinds
    ''' </summary>
    ''' <value>Boolean value; the default value is: TRUE</value>
    ''' <returns>Boolean value</returns>
    Property AllowDeletionOfMissingKinds As Boolean



    ''' <summary>
    ''' Cost calculation and selling-price calculation each have their own propagate flag, so
    ''' one may be on while the other is off.
    ''' </summary>
    Property PropagateToGroupOnCostCalculation As Boolean

    Property PropagateToGroupOnSellingPriceCalculation As Boolean

    ''' <summary>
    ''' Computing embedded workbooks in columns
    ''' </summary>
    ''' <value>Boolean value</value>
    ''' <returns>Boolean value</returns>
    Property AlwaysCalculateEmbeddedWorkbooks As Boolean

    ''' <summary>
    ''' Apart from Estimate, this is the only read-only option here: a macro can read it but
    ''' cannot change it through ICalculationOptions.
    ''' </summary>
    ReadOnly Property CostAndTimeDetailsForTimeframes As Boolean
End Interface
