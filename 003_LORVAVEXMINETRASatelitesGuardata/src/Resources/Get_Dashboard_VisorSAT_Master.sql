--VERSION: !V1.0.0
-- {0}: the SAT viewer rows of one direction and voucher type, for the VisorSAT and VisorVersus dashboards.
-- @TIPO: I, E or P (voucher type); @ORIGEN: C (clients: emitted) or P (suppliers: received);
-- @FHA_INIT / @FHA_END: the years between; @MODULO: the calling module; @OUTPUTABLE: S lists the rows.
SELECT @MODULO AS MODULO, EJERCICIO, PERIODO, FACTURA_DIRECCION, CFDI_TIPO, VIGENTES, CANCELADAS, CFDI_TOTAL, SUBTOTAL, DESCUENTO, TOTAL, RET_TOTAL, TRAS_TOTAL
FROM VisoresSAT_ENC
WHERE NUM_DOC > 0 AND SUBSTRING(CFDI_TIPO, 1, 1) = @TIPO
  AND FACTURA_DIRECCION = CASE @ORIGEN WHEN 'C' THEN 'Emitidas' ELSE 'Recibidas' END
  AND EJERCICIO BETWEEN YEAR(@FHA_INIT) AND YEAR(@FHA_END) AND @OUTPUTABLE = 'S'
ORDER BY EJERCICIO, NUM_DOC
