-- Views of the model (MariaDB/MySQL). The schema is created from the EF model first, which makes a table for each
-- view entity; each is dropped here and replaced by its view, computed from the tables the program writes.
-- vx_* are helpers of this file only (no entity set); vx_booleanos gives computed flags the TINYINT(1) type read as Boolean.

-- Literals and computed text take the tables' utf8mb4, which the client library can read (not utf8mb3).
SET NAMES utf8mb4;

CREATE TABLE IF NOT EXISTS vx_booleanos (Valor TINYINT(1) NOT NULL PRIMARY KEY);
INSERT IGNORE INTO vx_booleanos (Valor) VALUES (0), (1);

-- Stamps of the accounting runs (no entity set): each run raises enumeraciones CONT.NUMGEN and, once saved, sets
-- FechaCreacion on the rows of that NumeroGeneracion; the rows themselves are written outside the program.
CREATE TABLE IF NOT EXISTS registrosactualizados (idRegistroActualizado INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  NumeroGeneracion INT NULL, FechaCreacion DATETIME NULL, KEY IX_NumeroGeneracion (NumeroGeneracion));

CREATE OR REPLACE VIEW vx_tomadorpoliza AS
SELECT ep.idPoliza, MIN(ep.idEntidadPoliza) AS idEntidadPoliza
FROM entidadespolizas ep WHERE ep.EsTomador = 1 GROUP BY ep.idPoliza;

CREATE OR REPLACE VIEW vx_tomadores AS
SELECT x.idPoliza, x.idEntidad, x.idDireccion,
       COALESCE(NULLIF(x.RazonSocial, ''), TRIM(CONCAT_WS(' ', x.Nombre, x.Apellidos))) AS Tomador,
       x.CIF, x.Email, x.Telefono1, x.Telefono2, x.FechaNacimiento,
       CASE WHEN REGEXP_REPLACE(IFNULL(x.Telefono1, ''), '[^0-9]', '') REGEXP '^(34)?[67][0-9]{8}$' THEN RIGHT(REGEXP_REPLACE(x.Telefono1, '[^0-9]', ''), 9)
            WHEN REGEXP_REPLACE(IFNULL(x.Telefono2, ''), '[^0-9]', '') REGEXP '^(34)?[67][0-9]{8}$' THEN RIGHT(REGEXP_REPLACE(x.Telefono2, '[^0-9]', ''), 9)
            ELSE '' END AS TelefonoMovilValido
FROM (SELECT tp.idPoliza, t.idEntidad, t.RazonSocial, t.Nombre, t.Apellidos, t.CIF, t.FechaNacimiento,
             COALESCE(NULLIF(ep.idDireccion, 0), t.idDireccionPrincipal) AS idDireccion,
             COALESCE(NULLIF(ep.Email, ''), t.Email) AS Email,
             COALESCE(NULLIF(ep.Telefono1, ''), t.Telefono1) AS Telefono1,
             COALESCE(NULLIF(ep.Telefono2, ''), t.Telefono2) AS Telefono2
      FROM vx_tomadorpoliza tp
      JOIN entidadespolizas ep ON ep.idEntidadPoliza = tp.idEntidadPoliza
      JOIN entidades t ON t.idEntidad = ep.idEntidad) x;

CREATE OR REPLACE VIEW vx_direcciones AS
SELECT d.idDireccion, d.Direccion, d.CodigoPostal, m.Nombre AS Poblacion, CONVERT(pr.CodigoProvincia USING utf8mb4) AS CodigoProvincia, pr.Nombre AS Provincia
FROM direcciones d
LEFT JOIN municipios m ON m.CodigoMunicipio = d.CodigoMunicipio
LEFT JOIN provincias pr ON pr.CodigoProvincia = COALESCE(NULLIF(d.CodigoProvincia, ''), m.CodigoProvincia);

CREATE OR REPLACE VIEW vx_fechasliquidacionrecibos AS
SELECT r.idRecibo,
       (SELECT MAX(la.Fecha) FROM liquidacionesagenterecibos lr JOIN liquidacionesagentes la ON la.idLiquidacionAgente = lr.idLiquidacionesAgente
        WHERE lr.idRecibo = r.idRecibo) AS FechaLiquidacionAgente,
       (SELECT MAX(lc.Fecha) FROM liquidacionescompaniasrecibos lcr JOIN liquidacionescompanias lc ON lc.idLiquidacionCia = lcr.idLiquidacionCia
        JOIN enumeraciones e ON e.idEnumeracion = lc.idTipoLiquidacion WHERE lcr.idRecibo = r.idRecibo AND e.Codigo = 'TIPLIQ.LIQUIDACION') AS FechaLiquidacionCia,
       (SELECT MAX(lc.Fecha) FROM liquidacionescompaniasrecibos lcr JOIN liquidacionescompanias lc ON lc.idLiquidacionCia = lcr.idLiquidacionCia
        JOIN enumeraciones e ON e.idEnumeracion = lc.idTipoLiquidacion WHERE lcr.idRecibo = r.idRecibo AND e.Codigo IN ('TIPLIQ.DESCOBRO', 'TIPLIQ.DEVUELTO')) AS FechaDescobroCia
FROM recibos r;

DROP TABLE IF EXISTS vf_recibosextendidos;
CREATE OR REPLACE VIEW vf_recibosextendidos AS
SELECT r.idRecibo, r.idPoliza, r.idAgente, r.idSubagente AS idSubAgente_Especial, p.idCompania, p.idRamo, r.idCausaBaja, r.idSituacion,
       r.idTipo, r.idTipoPago, r.idRemesa, r.idAsientoDevueltoBanco, da.CodigoProvincia AS idProvincia,
       r.CodigoRecibo, r.NumeroRecibo, COALESCE(NULLIF(r.TipoRecibo, ''), etr.Descripcion) AS TipoRecibo,
       p.NumeroPoliza, CONCAT(IFNULL(c.Codigo, ''), '-', IFNULL(p.NumeroPoliza, '')) AS CiaNumeroPoliza, p.BienesAsegurados, p.Matricula,
       c.Codigo AS CodigoCia, c.Nombre AS Compania, ra.Descripcion AS Ramo, a.Codigo AS CodigoAgente, a.Nombre AS Agente, s.Nombre AS SubAgente,
       da.Poblacion AS Oficina, da.CodigoProvincia AS ProvinciaAgente,
       vt.Tomador, vt.CIF AS CIFTomador, IFNULL(vt.Email, '') AS EmailTomador, IFNULL(vt.Telefono1, '') AS Telefono1Tomador,
       IFNULL(vt.Telefono2, '') AS Telefono2Tomador,
       IFNULL(vt.TelefonoMovilValido, '') AS TelefonoMovilValido,
       ecb.Descripcion AS CausaBaja, etp.Descripcion AS TipoPago, r.IBAN, r.IBANCorrecto,
       CASE WHEN IFNULL(r.IBAN, '') <> '' THEN r.IBAN ELSE etp.Descripcion END AS IBANoTipoPago,
       r.FechaEfecto, r.FechaVencimiento, r.FechaBaja, r.FechaPago, r.FechaFacturacion, r.FechaDevolucionBanco, r.FechaAsientoDevueltoBanco,
       r.FechaImpresionTalon, r.FechaRecepcionCia, p.FechaMandato, fl.FechaLiquidacionAgente, fl.FechaLiquidacionCia,
       r.TotalRecibo, r.PrimaNeta, IFNULL(r.PrimaNeta, 0) + IFNULL(r.BonificacionORecargo, 0) + 0e0 AS PrimaNetaBonificada,
       r.TotalComision, IFNULL(r.TotalComision, 0) - IFNULL(r.RecargoExterno, 0) AS ComisionReciboPrimaNeta, 0e0 AS SeltefenComisionConsorcio,
       IFNULL(r.RecargoExterno, 0) + 0e0 AS SeltefenRecargoExterno,
       r.SeltefenComisionTotal + 0e0 AS SeltefenComisionTotal, r.PorcentajeComisionAgente, r.ComisionAgente,
       IFNULL(r.TotalRecibo, 0) - IFNULL(r.TotalComision, 0) AS LiquidoCia,
       IFNULL(r.ComisionAgente, 0) + 0e0 AS ImporteALiquidarAgente,
       CASE WHEN IFNULL(r.ComisionAgente, 0) < 0 THEN 'DESCUENTO' ELSE 'COMISIÓN' END AS TipoLiquidacionAgente, p.AvisosEntidades AS Observaciones
FROM recibos r
JOIN polizassg p ON p.idPoliza = r.idPoliza
LEFT JOIN companias c ON c.idCompania = p.idCompania
LEFT JOIN ramos ra ON ra.idRamo = p.idRamo
LEFT JOIN agentes a ON a.idAgente = r.idAgente
LEFT JOIN subagentes s ON s.idSubagente = r.idSubagente
LEFT JOIN vx_direcciones da ON da.idDireccion = a.idDireccion
LEFT JOIN vx_tomadores vt ON vt.idPoliza = p.idPoliza
LEFT JOIN enumeraciones ecb ON ecb.idEnumeracion = r.idCausaBaja
LEFT JOIN enumeraciones etr ON etr.idEnumeracion = r.idTipo
LEFT JOIN enumeraciones etp ON etp.idEnumeracion = r.idTipoPago
LEFT JOIN vx_fechasliquidacionrecibos fl ON fl.idRecibo = r.idRecibo;

DROP TABLE IF EXISTS vf_recibosextendidos_lc;
CREATE OR REPLACE VIEW vf_recibosextendidos_lc AS
SELECT r.idRecibo, r.idPoliza, p.idCompania, r.idCausaBaja, IFNULL(r.idTipoPago, 0) AS idTipoPago,
       r.CodigoRecibo, r.NumeroRecibo, COALESCE(NULLIF(r.TipoRecibo, ''), etr.Descripcion) AS TipoRecibo, p.NumeroPoliza,
       c.Codigo AS CodigoCia, c.Nombre AS Compania, vt.Tomador, ecb.Descripcion AS MotivoBajaCia, ecd.Codigo AS CodigoDevolucionBanco,
       r.FechaEfecto, r.FechaVencimiento, r.FechaBaja, r.FechaPago, r.FechaFacturacion, r.FechaDevolucionBanco, rm.Fecha AS FechaRemesa,
       fl.FechaLiquidacionCia, fl.FechaDescobroCia,
       r.TotalRecibo, r.TotalComision, IFNULL(r.TotalComision, 0) - IFNULL(r.RecargoExterno, 0) AS ComisionReciboPrimaNeta, 0e0 AS SeltefenComisionConsorcio,
       IFNULL(r.RecargoExterno, 0) + 0e0 AS SeltefenRecargoExterno, IFNULL(r.TotalRecibo, 0) - IFNULL(r.TotalComision, 0) AS LiquidoCia
FROM recibos r
JOIN polizassg p ON p.idPoliza = r.idPoliza
LEFT JOIN companias c ON c.idCompania = p.idCompania
LEFT JOIN vx_tomadores vt ON vt.idPoliza = p.idPoliza
LEFT JOIN remesas rm ON rm.idRemesa = r.idRemesa
LEFT JOIN enumeraciones ecb ON ecb.idEnumeracion = r.idCausaBaja
LEFT JOIN enumeraciones ecd ON ecd.idEnumeracion = r.idCausaDevolucion
LEFT JOIN enumeraciones etr ON etr.idEnumeracion = r.idTipo
LEFT JOIN vx_fechasliquidacionrecibos fl ON fl.idRecibo = r.idRecibo;

DROP TABLE IF EXISTS vf_recibosextendidos_ti;
CREATE OR REPLACE VIEW vf_recibosextendidos_ti AS
SELECT r.idRecibo, r.idPoliza, r.CodigoRecibo, r.NumeroRecibo, p.NumeroPoliza, CAST(p.NumeroSuplemento AS CHAR) AS NumeroSuplemento,
       c.Nombre AS Compania, ra.Descripcion AS Ramo, vt.Tomador, vt.CIF AS CIFTomador, p.Matricula,
       r.FechaEfecto, r.FechaVencimiento, r.FechaBaja, r.FechaPago, r.TotalRecibo
FROM recibos r
JOIN polizassg p ON p.idPoliza = r.idPoliza
LEFT JOIN companias c ON c.idCompania = p.idCompania
LEFT JOIN ramos ra ON ra.idRamo = p.idRamo
LEFT JOIN vx_tomadores vt ON vt.idPoliza = p.idPoliza;

DROP TABLE IF EXISTS vf_recibos_estadisticas;
CREATE OR REPLACE VIEW vf_recibos_estadisticas AS
SELECT r.idRecibo, IFNULL(r.idAgente, p.idAgente) AS idAgente, r.idSubagente AS idSubAgente, p.idCompania, p.idRamo, a.Nombre AS Agente,
       CONCAT(IFNULL(c.Codigo, ''), '-', IFNULL(p.NumeroPoliza, '')) AS CiaNumeroPoliza,
       CASE WHEN etr.Codigo IN ('TRC.E', 'TRC.ES', 'TRC.EX') THEN 'EMISIÓN' ELSE 'CARTERA' END AS TipoProduccion,
       r.FechaEfecto, r.FechaBaja, IFNULL(r.TotalRecibo, 0e0) AS TotalRecibo, IFNULL(r.TotalComision, 0e0) AS TotalComision,
       IFNULL(r.ComisionAgente, 0e0) AS ComisionAgente, IFNULL(r.SeltefenComisionTotal, 0) + 0e0 AS SeltefenComisionTotal
FROM recibos r
JOIN polizassg p ON p.idPoliza = r.idPoliza
LEFT JOIN enumeraciones etr ON etr.idEnumeracion = r.idTipo
LEFT JOIN companias c ON c.idCompania = p.idCompania
LEFT JOIN agentes a ON a.idAgente = IFNULL(r.idAgente, p.idAgente);

DROP TABLE IF EXISTS vf_polizasextendidas;
CREATE OR REPLACE VIEW vf_polizasextendidas AS
SELECT p.idPoliza, p.idAgente, p.idSubAgente, p.idCompania, p.idRamo, p.idCausaBaja, p.idDuracion, p.idTipoCobro, p.idTipoPago,
       CASE WHEN p.FechaBaja IS NULL THEN NULL ELSE p.idCausaBaja END AS idSituacion, p.idFicheroPresupuesto,
       CASE WHEN 1 = 0 THEN p.idPoliza END AS idMultitarificador, CASE WHEN 1 = 0 THEN p.idPoliza END AS idOrigenPresupuesto,
       p.NumeroPoliza, p.NumeroSuplemento, CAST(p.NumeroSuplemento AS CHAR) AS NumeroSuplemento_String,
       CONCAT(IFNULL(c.Codigo, ''), '-', IFNULL(p.NumeroPoliza, '')) AS CiaNumeroPoliza,
       CONCAT(IFNULL(c.Codigo, ''), '-', IFNULL(p.NumeroPoliza, ''), '-', p.NumeroSuplemento) AS ReferenciaSeltefen, p.NumeroDirectorio,
       c.Codigo AS CodigoCia, c.Nombre AS Compania, ra.Descripcion AS Ramo, ef.Descripcion AS FamiliaRamo,
       a.Codigo AS CodigoAgente, a.Nombre AS Agente, s.Codigo AS CodigoSubAgente, s.Nombre AS SubAgente,
       vt.Tomador, vt.CIF AS CIFTomador, vt.Email AS EmailTomador, vt.Telefono1 AS Telefono1Tomador, vt.Telefono2 AS Telefono2Tomador,
       IFNULL(vt.TelefonoMovilValido, '') AS TelefonoMovilValido, dt.Direccion AS DireccionTomador, dt.CodigoPostal AS CodigoPostalTomador,
       dt.Poblacion AS PoblacionTomador, dt.Provincia AS ProvinciaTomador, vt.FechaNacimiento AS FechaNacimientoTomador,
       CASE WHEN vt.FechaNacimiento IS NULL THEN NULL
            WHEN DATE_FORMAT(CURDATE(), '%m%d') < DATE_FORMAT(vt.FechaNacimiento, '%m%d') THEN YEAR(CURDATE()) - YEAR(vt.FechaNacimiento) - 1
            ELSE YEAR(CURDATE()) - YEAR(vt.FechaNacimiento) END AS EdadTomador,
       p.BienesAsegurados, p.Matricula, p.Coberturas, p.Coberturas AS Garantias, p.DescripcionSuplemento, p.AvisosEntidades AS Observaciones,
       ecb.Descripcion AS CausaBaja, etp.Descripcion AS TipoPago, p.IBAN, p.RechazoSuplemento,
       CASE WHEN 1 = 0 THEN p.idPoliza END AS PlazoRetornoComision,
       p.FechaIncorporacionPropuesta AS FechaAlta, p.FechaEfecto, p.FechaVencimiento, p.FechaBaja, p.FechaIncorporacionPropuesta,
       p.FechaAceptacionPresupuesto, p.FechaDocumentosSuplementoRevisado, p.FechaMandato,
       (SELECT COUNT(*) FROM documentospolizassg d WHERE d.idPoliza = p.idPoliza AND d.idFichero IS NULL) AS DocumentosPendientesSubir,
       (SELECT COUNT(*) FROM documentospolizassg d WHERE d.idPoliza = p.idPoliza AND d.idFichero IS NOT NULL AND d.FechaComprobacion IS NULL) AS DocumentosPendientesComprobar
FROM polizassg p
LEFT JOIN companias c ON c.idCompania = p.idCompania
LEFT JOIN ramos ra ON ra.idRamo = p.idRamo
LEFT JOIN enumeraciones ef ON ef.idEnumeracion = ra.idFamilia
LEFT JOIN agentes a ON a.idAgente = p.idAgente
LEFT JOIN subagentes s ON s.idSubagente = p.idSubAgente
LEFT JOIN vx_tomadores vt ON vt.idPoliza = p.idPoliza
LEFT JOIN vx_direcciones dt ON dt.idDireccion = vt.idDireccion
LEFT JOIN enumeraciones ecb ON ecb.idEnumeracion = p.idCausaBaja
LEFT JOIN enumeraciones etp ON etp.idEnumeracion = p.idTipoPago;

DROP TABLE IF EXISTS vf_polagrextendidas;
CREATE OR REPLACE VIEW vf_polagrextendidas AS
SELECT pa.idPolizaAgrario, pa.idAgente, pa.idSubagente, pa.idCia, pa.idPlanLinea, pa.poliza, h.referenciaHP,
       a.Codigo AS CodigoAgente, a.Nombre AS Agente, c.Nombre AS Compania, pl.planLinea AS PlanLinea, pl.Descripcion AS PlanLineaDescripcion,
       LEFT(pl.planLinea, 4) AS Grupo, CAST(NULL AS CHAR) AS Colectivo, CAST(NULL AS CHAR) AS directorio,
       COALESCE(NULLIF(ea.RazonSocial, ''), TRIM(CONCAT_WS(' ', ea.Nombre, ea.Apellidos))) AS Asegurado, ea.CIF AS CIFAsegurado,
       COALESCE(NULLIF(et.RazonSocial, ''), TRIM(CONCAT_WS(' ', et.Nombre, et.Apellidos))) AS Tomador, et.CIF AS CIFTomador,
       pa.fechaPoliza, pa.fechaPoliza AS fechaPropuesta, IFNULL(pa.anoContable, 0) AS anoContable,
       IFNULL((SELECT QUARTER(MAKEDATE(2000, 1) + INTERVAL MIN(hc.Mes) - 1 MONTH) FROM historicocomisiones hc WHERE hc.idPolizaAgrario = pa.idPolizaAgrario AND hc.Ano = pa.anoContable), 0) AS trimestreContable,
       IFNULL(pa.primaComercialNeta, 0e0) AS primaComercial, IFNULL(pa.primaComercialNeta, 0e0) AS primaComercialNeta, 0e0 AS bonificacionRecargo, 0e0 AS recargoPrima,
       0e0 AS recargoFLCCS, 0e0 AS subvencionENESA, 0e0 AS subvencionCCAA,
       IFNULL(pa.primaComercialNeta, 0e0) AS aCargoTomador,
       CASE WHEN IFNULL(pa.primaComercialNeta, 0) = 0 THEN 0e0 ELSE IFNULL(h.comisionAgente, 0) * 100 / pa.primaComercialNeta END AS porcentajeAplicado,
       IFNULL(h.comisionAgente, 0e0) AS comisionesComisionAgente, IFNULL(h.incentivoAgente, 0e0) AS comisionesIncentivoAgente,
       pa.previstasComisionAgente, pa.previstasIncentivoAgente, IFNULL(h.totalComisiones, 0e0) AS totalComisiones, pa.totalPrevistas,
       IFNULL(h.totalComisiones, 0e0) - pa.totalPrevistas AS diferencia
FROM polizasagrario pa
LEFT JOIN agentes a ON a.idAgente = pa.idAgente
LEFT JOIN companias c ON c.idCompania = pa.idCia
LEFT JOIN planeslineas pl ON pl.idPlanLineas = pa.idPlanLinea
LEFT JOIN entidades ea ON ea.idEntidad = pa.idAsegurado
LEFT JOIN entidades et ON et.idEntidad = pa.idTomador
LEFT JOIN (SELECT idPolizaAgrario, SUM(comisionAgente) AS comisionAgente, SUM(incentivoAgente) AS incentivoAgente,
                  SUM(totalComisiones) + 0e0 AS totalComisiones, MAX(ReferenciaHP) AS referenciaHP
           FROM historicocomisiones GROUP BY idPolizaAgrario) h ON h.idPolizaAgrario = pa.idPolizaAgrario;

DROP TABLE IF EXISTS vf_documentospolizassgextendidas;
CREATE OR REPLACE VIEW vf_documentospolizassgextendidas AS
SELECT d.idDocumento, d.idPoliza, d.idFichero, d.idDocumentoASolicitar, d.idUsuarioAdjuntaFichero, d.idUsuarioComprueba,
       COALESCE(NULLIF(d.Descripcion, ''), ds.Documento) AS Descripcion, f.NombreFichero, o.Valor AS Obligatorio,
       COALESCE(f.Fecha, d.Fecha) AS Fecha, d.FechaComprobacion,
       p.NumeroPoliza, p.NumeroSuplemento, c.Nombre AS Compania, ra.Descripcion AS Ramo, p.Matricula, vt.Tomador, vt.CIF AS CIFTomador,
       p.FechaBaja, p.FechaAceptacionPresupuesto, p.FechaDocumentosSuplementoRevisado
FROM documentospolizassg d
JOIN polizassg p ON p.idPoliza = d.idPoliza
JOIN vx_booleanos o ON o.Valor = (d.idDocumentoASolicitar IS NOT NULL)
LEFT JOIN documentosasolicitar ds ON ds.idDocumento = d.idDocumentoASolicitar
LEFT JOIN ficheros f ON f.idFichero = d.idFichero
LEFT JOIN companias c ON c.idCompania = p.idCompania
LEFT JOIN ramos ra ON ra.idRamo = p.idRamo
LEFT JOIN vx_tomadores vt ON vt.idPoliza = p.idPoliza;

DROP TABLE IF EXISTS vf_liquidacionesagentesverifactu;
CREATE OR REPLACE VIEW vf_liquidacionesagentesverifactu AS
SELECT l.idLiquidacionAgente, l.idAgente, l.idLiquidacionAgente AS idFactura, l.idTipoLiquidacion, a.Codigo AS AgenteCodigo, a.Nombre AS Agente,
       CONCAT(IFNULL(a.Codigo, ''), ' - ', IFNULL(a.Nombre, '')) AS AgenteCodigoDescripcion, COALESCE(NULLIF(l.CIF, ''), a.CIF) AS AgenteEmpresaCifNif,
       l.NumeroFactura, CAST(l.idLiquidacionAgente AS CHAR) AS NumeroLiquidacion, e.Descripcion AS TipoLiquidacion,
       l.Fecha, l.FechaFactura, YEAR(l.Fecha) AS `Año`, MONTH(l.Fecha) AS Mes, l.Importe,
       (SELECT rv.Estado FROM registrosverifactu rv WHERE rv.idAplicacion = l.idLiquidacionAgente AND rv.Aplicacion = 1
        ORDER BY rv.idRegistro DESC LIMIT 1) AS Estado
FROM liquidacionesagentes l
LEFT JOIN agentes a ON a.idAgente = l.idAgente
LEFT JOIN enumeraciones e ON e.idEnumeracion = l.idTipoLiquidacion;

DROP TABLE IF EXISTS vf_liquidacionesciasextendidas;
CREATE OR REPLACE VIEW vf_liquidacionesciasextendidas AS
SELECT l.idLiquidacionCia AS idliquidacioncia, l.idPagoLiquidacionCia, c.idCompania, l.idTipoLiquidacion, e.Descripcion AS TipoLiquidacion,
       c.Codigo AS CodigoCia, c.Nombre AS Compania, l.Fecha, pg.FechaPago, l.NumeroGeneracion, l.ReferenciaHP, l.Importe,
       (SELECT COUNT(*) FROM liquidacionescompaniasrecibos lr WHERE lr.idLiquidacionCia = l.idLiquidacionCia) AS NumeroRecibos
FROM liquidacionescompanias l
LEFT JOIN pagosliquidacionescias pg ON pg.idPago = l.idPagoLiquidacionCia
-- The insurer of its payment, else (a settlement without payment, such as a return to the insurers' DEVUELTO) that of its receipts' policy.
LEFT JOIN companias c ON c.idCompania = COALESCE(pg.idCia, (SELECT MIN(p.idCompania) FROM liquidacionescompaniasrecibos lr
  JOIN recibos r ON r.idRecibo = lr.idRecibo JOIN polizassg p ON p.idPoliza = r.idPoliza WHERE lr.idLiquidacionCia = l.idLiquidacionCia))
LEFT JOIN enumeraciones e ON e.idEnumeracion = l.idTipoLiquidacion;

DROP TABLE IF EXISTS vf_liquidacionesrecibosextendidas;
CREATE OR REPLACE VIEW vf_liquidacionesrecibosextendidas AS
SELECT lr.idLiquidacionCompaniaRecibo, lr.idLiquidacionCia, IFNULL(l.idPagoLiquidacionCia, 0) AS idPagoLiquidacionCia, lr.idRecibo, r.idPoliza, r.CodigoRecibo,
       p.NumeroPoliza AS numeroPoliza, vt.Tomador AS nombreTomador, a.Nombre AS nombreCobrador,
       CASE WHEN p.FechaBaja IS NULL THEN 'EN VIGOR' ELSE 'BAJA' END AS estadoPoliza,
       r.TotalRecibo AS totalRecibo, lr.Importe AS totalCia, r.TotalComision AS totalASG, r.TotalRecibo AS importeRecibido,
       CASE WHEN pg.FechaPago IS NULL THEN 'SI' ELSE 'NO' END AS pendientePagoCia,
       CASE WHEN pg.FechaPago IS NULL AND r.FechaVencimiento >= CURDATE() THEN 'SI' ELSE 'NO' END AS pendientePagoVigenciaRecibo
FROM liquidacionescompaniasrecibos lr
JOIN recibos r ON r.idRecibo = lr.idRecibo
JOIN polizassg p ON p.idPoliza = r.idPoliza
LEFT JOIN liquidacionescompanias l ON l.idLiquidacionCia = lr.idLiquidacionCia
LEFT JOIN pagosliquidacionescias pg ON pg.idPago = l.idPagoLiquidacionCia
LEFT JOIN agentes a ON a.idAgente = r.idAgente
LEFT JOIN vx_tomadores vt ON vt.idPoliza = p.idPoliza;

DROP TABLE IF EXISTS vf_siniestrosextendidos;
CREATE OR REPLACE VIEW vf_siniestrosextendidos AS
SELECT s.idSiniestro, s.idPoliza, s.idUsuarioCreador, p.NumeroPoliza, c.Nombre AS Compania, ra.Descripcion AS Ramo, vt.Tomador,
       vt.CIF AS CIFTomador, s.MatriculaContrario,
       CONCAT(IFNULL(c.Codigo, ''), '-', IFNULL(p.NumeroPoliza, ''), '-', p.NumeroSuplemento) AS ReferenciaSeltefenHP,
       COALESCE(NULLIF(s.Matricula, ''), p.Matricula) AS Matricula, s.ReferenciaCompania, s.DescripcionSiniestro,
       s.FechaAccidente, s.FechaAlta, s.FechaCierre, s.FechaProximoRecordatorio
FROM siniestros s
JOIN polizassg p ON p.idPoliza = s.idPoliza
LEFT JOIN companias c ON c.idCompania = p.idCompania
LEFT JOIN ramos ra ON ra.idRamo = p.idRamo
LEFT JOIN vx_tomadores vt ON vt.idPoliza = p.idPoliza;

DROP TABLE IF EXISTS vf_siniestros_eiac_extendidos;
CREATE OR REPLACE VIEW vf_siniestros_eiac_extendidos AS
SELECT x.idSiniestroEIAC, s.idSiniestro, s.idPoliza, p.NumeroPoliza, x.NumeroExpediente AS numeroreferencia, x.Descripcion AS descripcionActividad,
       x.Descripcion AS observaciones, x.FechaInicio AS FechaDeclaracion, x.FechaInicio
FROM expedientessiniestros_eiac x
LEFT JOIN siniestros s ON s.idSiniestro = (SELECT MIN(s2.idSiniestro) FROM siniestros s2 WHERE s2.ReferenciaCompania = x.NumeroExpediente)
LEFT JOIN polizassg p ON p.idPoliza = s.idPoliza;
