' Part of the plain stand-in for Inventor's API (not the real API): the enumerations the code uses.
' Member names are Inventor's (the code stores ObjectTypeEnum names as data). Values follow Inventor's
' API reference where it gives them; the ones marked (*) were not found there and are placeholders.
Namespace Global.Inventor

    ''' <summary>
    ''' Holds only a subset of Inventor's members, so the name of any other Inventor object type has
    ''' no member here and cannot be parsed into one.
    ''' </summary>
    Public Enum ObjectTypeEnum
        kApplicationObject = 50331904 ' (*)
        kComponentOccurrenceObject = 67113776
        kFaceObject = 67119408
        kFaceProxyObject = 67119520
        kEdgeObject = 67120176
        kEdgeProxyObject = 67120288
        kVertexObject = 67120432
        kVertexProxyObject = 67120544
        kPartComponentDefinitionObject = 83886592
        kPartFeatureObject = 83886848
        kWorkPlaneObject = 83887616
        kWorkPlaneProxyObject = 83887776
        kWorkAxisObject = 83891200
        kWorkAxisProxyObject = 83891360
        kWorkPointObject = 83893504
        kWorkPointProxyObject = 83893664
        kChamferFeatureObject = 83909120
        kCircularPatternFeatureObject = 83909632
        kCoilFeatureObject = 83910144
        kExtrudeFeatureObject = 83910656
        kFaceDraftFeatureObject = 83911168
        kFilletFeatureObject = 83911680
        kHoleFeatureObject = 83912192
        kLoftFeatureObject = 83912704
        kMirrorFeatureObject = 83913216
        kRectangularPatternFeatureObject = 83913728
        kRevolveFeatureObject = 83914240
        kRibFeatureObject = 83914752
        kShellFeatureObject = 83915264
        kSplitFeatureObject = 83915776
        kSweepFeatureObject = 83916288
        kThreadFeatureObject = 83916800
        kNonParametricBaseFeatureObject = 83920896
        kReferenceFeatureObject = 83921152
        kPlanarSketchObject = 83924736
        kSketch3DObject = 83936256
        kWorkSurfaceObject = 83945216
        kEmbossFeatureObject = 83953664
        kThickenFeatureObject = 83955200
        kiFeatureObject = 83998208
        kCombineFeatureObject = 84001536
        kUserCoordinateSystemObject = 84008192
        kAngleConstraintObject = 100665088
        kInsertConstraintObject = 100665344
        kMateConstraintObject = 100665856
        kFlushConstraintObject = 100666368
        kTangentConstraintObject = 100667392
        kTransitionalConstraintObject = 100667904
        kAssemblySymmetryConstraintObject = 100668416
        kAssemblyComponentDefinitionObject = 100663552 ' (*)
        kWeldmentComponentDefinitionObject = 100690432 ' (*)
        kSheetMetalComponentDefinitionObject = 150995200 ' (*)
        kBendFeatureObject = 150995456 ' (*)
        kContourFlangeFeatureObject = 150995712 ' (*)
        kFaceFeatureObject = 150995968 ' (*)
        kFlangeFeatureObject = 150996224 ' (*)
        kCutFeatureObject = 150996480 ' (*)
    End Enum

    ''' <summary>
    ''' Inventor also has design element, foreign model and SAT file document types, with values
    ''' 12294 to 12296; this stub has no members for them.
    ''' </summary>
    Public Enum DocumentTypeEnum
        kUnknownDocumentObject = 12289
        kPartDocumentObject = 12290
        kAssemblyDocumentObject = 12291
        kDrawingDocumentObject = 12292
        kPresentationDocumentObject = 12293
        kNoDocument = 12297
    End Enum

    Public Enum HealthStatusEnum
        kUnknownHealth = 11777
        kUpToDateHealth = 11778
        kOutOfDateHealth = 11779
        kDriverLostHealth = 11780
        kInErrorHealth = 11781
        kDeletedHealth = 11782
        kCannotComputeHealth = 11783
        kSuppressedHealth = 11784
        kBeyondStopNodeHealth = 11785
        kInconsistentHealth = 11786
        kRedundantHealth = 11787
        kNewlyAddedHealth = 11788
        kInvalidLimitsHealth = 11789
        kJointDOFLockedHealth = 11790
    End Enum

    Public Enum MateConstraintSolutionTypeEnum
        kOpposedSolutionType = 115457
        kAlignedSolutionType = 115458
        kUndirectedSolutionType = 115459
        kNoSolutionType = 115460
    End Enum

    Public Enum AngleConstraintSolutionTypeEnum
        kDirectedSolution = 78593
        kUndirectedSolution = 78594
        kReferenceVectorSolution = 78595
    End Enum

    Public Enum EventTimingEnum
        kBefore = 4097
        kAfter = 4098
        kAbort = 4099
    End Enum

    Public Enum HandlingCodeEnum
        kEventHandled = 513
        kEventNotHandled = 514
        kEventCanceled = 515
    End Enum

    Public Enum CommandTypesEnum
        kShapeEditCmdType = 1
        kQueryOnlyCmdType = 2
        kFileOperationsCmdType = 4
        kFilePropertyEditCmdType = 8
        kUpdateWithReferencesCmdType = 16
        kNonShapeEditCmdType = 32
        kReferencesChangeCmdType = 64
        kSchemaChangeCmdType = 128
        kEditMaskCmdType = 57
    End Enum

    Public Enum InterfaceStyleEnum
        kClassicInterface = 1 ' (*)
        kRibbonInterface = 2 ' (*)
    End Enum

    Public Enum StylesLibraryAccessEnum
        kReadOnlyStylesLibraryAccess = 54017
        kReadWriteStylesLibraryAccess = 54018
        kNoStylesLibraryAccess = 54019
    End Enum

    Public Enum ParameterTypeEnum
        kModelParameter = 11521
        kReferenceParameter = 11522
        kTableParameter = 11523
        kUserParameter = 11524
        kDerivedParameter = 11525
    End Enum

    Public Enum ConstraintStatusEnum
        kFullyConstrainedConstraintStatus = 51713
        kUnderConstrainedConstraintStatus = 51714
        kOverConstrainedConstraintStatus = 51715
        kUnknownConstraintStatus = 51716
    End Enum

    Public Enum DesignViewTypeEnum
        kMasterDesignViewType = 57345
        kPrivateDesignViewType = 57346
        kPublicDesignViewType = 57347
        kTransientDesignViewType = 57348
    End Enum

    ' Only imported by the code (ALTEREL.ConstraintIdentifier.vb); the members are placeholders (*).
    Public Enum MessageBoxButtonsEnum
        kOKOnlyButtons = 0
    End Enum

    Public Enum MessageBoxReturnValueEnum
        kOKReturnValue = 1
    End Enum

End Namespace
