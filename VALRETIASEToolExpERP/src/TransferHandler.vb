' Runs one export: the parser reads the input, then the formatter is initialised, writes the node
' files, writes the BOM files and finalises. Each step runs only if the previous one succeeded. On
' failure, the ErrText of the failing component is logged. The result is True only when
' finalisation succeeds.
Imports log4net
Imports VALRETIA.Framework.Interfaces

Public Class TransferHandler

#Region "Attributes"
  Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
  Private _InParser As ITransferInputParser
  Private _OutConfig As ITransferOutputOptions
  Private _OutFomatter As ITransferOutputFormatter
#End Region

#Region "Transfer"
  Public Function DoTransfer(Parser As ITransferInputParser, OutputConfig As ITransferOutputOptions,
                             Formatter As ITransferOutputFormatter) As Boolean
    Dim _RetValue As Boolean = False

    logger.Info("Start Transfer")
    _InParser = Parser
    _OutConfig = OutputConfig
    _OutFomatter = Formatter

    logger.Info("Start read input information ")
    Dim _BomOk As Boolean
    If _InParser.ReadInputItems() Then
      logger.Debug("Got input information, prepare output information ")
      If _OutFomatter.InitOutput(_OutConfig, _InParser) Then
        logger.Debug("Output information ready, write output file(s)")
        Dim _NodesOk As Boolean = _OutFomatter.WriteNodes(_InParser.TConfig, _InParser)
        If _NodesOk Then
          logger.Debug("Write data to node file(s) ready.")
        Else
          logger.Error("Error generate node file(s).")
          logger.Error(_OutFomatter.ErrText)
        End If

        If _NodesOk Then
          _BomOk = _OutFomatter.WriteBom(_InParser.TConfig, _InParser)
          If _BomOk Then
            logger.Debug("Write data to BOM file(s) ready.")
          Else
            logger.Error("Error generate BOM file(s).")
            logger.Error(_OutFomatter.ErrText)
          End If
        End If

        ' _BomOk stays False when the node files failed, so finalisation is skipped. The
        ' non-short-circuit And is harmless here because both operands are plain Booleans.
        If _NodesOk And _BomOk Then
          _RetValue = _OutFomatter.FinalizeOuput()
        End If
      Else
        logger.Error(_OutFomatter.ErrText)
      End If
    Else
      logger.Error(_InParser.ErrText)
    End If

    logger.Info("End Transfer")
    Return _RetValue

  End Function
#End Region

End Class
