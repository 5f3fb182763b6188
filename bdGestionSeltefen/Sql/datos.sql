-- Seed data (MariaDB): what the jobs look up by literal code. No user ships: README says how to add the first one.
-- Values marked (configurar) are the owner's to fill in (ucGruposEnumeraciones).

INSERT INTO gruposenumeraciones (Grupo, Descripcion, Oculto) VALUES
  ('CABA', 'Causas de baja de recibos y pólizas', 0),
  ('CABAAMO', 'Causas de baja de amortizaciones', 0),
  ('CAMPSMS', 'Campañas de SMS', 0),
  ('CARGOS', 'Cargos de personas de contacto', 0),
  ('DEPART', 'Departamentos de compañías', 0),
  ('CAUD', 'Causas de devolución bancaria', 0),
  ('CAUSIN', 'Causas de siniestros', 0),
  ('CCA', 'Cuentas de cargo y abono', 0),
  ('COOEVF', 'Códigos de error Verifactu', 0),
  ('CULPA', 'Culpabilidad en siniestros', 0),
  ('DOCRAM', 'Documentos a solicitar por ramo', 0),
  ('DUR', 'Duración de pólizas', 0),
  ('FAMDGS', 'Familias de ramos DGS', 0),
  ('FAMRAM', 'Familias de ramos', 0),
  ('GRU', 'Grupos de ramos', 0),
  ('GRUPLA', 'Grupos de plantillas', 0),
  ('MODPOLAGRA', 'Modificaciones de pólizas agrarias', 0),
  ('PIVA', 'Porcentajes de IVA', 0),
  ('SEXO', 'Sexo', 0),
  ('TCO', 'Tipos de cobro', 0),
  ('TEMAS', 'Temas de la aplicación', 0),
  ('TFVF', 'Tipos de factura Verifactu', 0),
  ('TGP', 'Tipos de gestión de pólizas', 0),
  ('TGS-CLASE', 'Clases de gestión de siniestros', 0),
  ('TGS-DEST', 'Destinatarios de gestiones de siniestros', 0),
  ('TIPDIR', 'Tipos de dirección', 0),
  ('TIPP', 'Tipos de pago', 0),
  ('TIPREM', 'Tipos de remesa', 0),
  ('TIPTRA', 'Tipos de tramitación de siniestros', 0),
  ('TRC', 'Tipos de recibo', 0),
  ('TTVF', 'Tipos de transmisión Verifactu', 0),
  ('ORGADMIN', 'Órgano de administración', 0),
  ('SITR', 'Situaciones de recibos', 0),
  ('TIPFIC', 'Tipos de fichero', 0),
  ('TIPLIQ', 'Tipos de liquidación con compañías', 0),
  ('TIPLIQAG', 'Tipos de liquidación a agentes', 0),
  ('CONT', 'Contadores', 0),
  ('CONTA', 'Contabilidad', 0),
  ('CONF', 'Configuración', 0),
  ('DATEMP', 'Datos de la empresa', 0),
  ('DECCORREDORES', 'Declaración anual de corredores', 0);


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CABA.05N' AS Codigo, 'Baja a los cinco años' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.CIE' AS Codigo, 'Anulado por la compañía (fichero EIAC)' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.DES' AS Codigo, 'Descobro (devolución del cobro)' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.DUP' AS Codigo, 'Duplicado' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.ER' AS Codigo, 'Error' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.PGD' AS Codigo, 'Pagado directamente' AS Descripcion, 6 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.PGO' AS Codigo, 'Pagado en compañía' AS Descripcion, 7 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.SUPL' AS Codigo, 'Baja por suplemento' AS Descripcion, 8 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.SUST' AS Codigo, 'Sustituido' AS Descripcion, 9 AS Orden, NULL AS V1
  UNION ALL SELECT 'CABA.VENCI' AS Codigo, 'Vencimiento (pago único)' AS Descripcion, 10 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CABA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CABAAMO.ANULADO' AS Codigo, 'Recibo anulado' AS Descripcion, 1 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CABAAMO';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CAMPSMS.GENERAL' AS Codigo, 'Campaña general' AS Descripcion, 1 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CAMPSMS';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CARGOS.DIRECTOR' AS Codigo, 'Director' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'CARGOS.ADMINISTRATIVO' AS Codigo, 'Administrativo' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CARGOS';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'DEPART.SINIESTROS' AS Codigo, 'Siniestros' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'DEPART.ADMINISTRACION' AS Codigo, 'Administración' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'DEPART.PRODUCCION' AS Codigo, 'Producción' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'DEPART';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CAUD.AC01' AS Codigo, 'IBAN incorrecto' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'CAUD.AM04' AS Codigo, 'Fondos insuficientes' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'CAUD.MD06' AS Codigo, 'Devolución solicitada por el cliente' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'CAUD.MS02' AS Codigo, 'Motivo no especificado por el cliente' AS Descripcion, 4 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CAUD';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CAUSIN.COLISION' AS Codigo, 'Colisión' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'CAUSIN.ROBO' AS Codigo, 'Robo' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'CAUSIN.INCENDIO' AS Codigo, 'Incendio' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'CAUSIN.AGUA' AS Codigo, 'Daños por agua' AS Descripcion, 4 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CAUSIN';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CCA.SELTEFEN' AS Codigo, 'Cuenta de la correduría' AS Descripcion, 1 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CCA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CULPA.ASEGURADO' AS Codigo, 'Culpa del asegurado' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'CULPA.CONTRARIO' AS Codigo, 'Culpa del contrario' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'CULPA.COMPARTIDA' AS Codigo, 'Culpa compartida' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CULPA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'DOCRAM.MDTO' AS Codigo, 'Mandato SEPA' AS Descripcion, 1 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'DOCRAM';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'DUR.A' AS Codigo, 'Anual' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'DUR.D' AS Codigo, 'Temporal' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'DUR.U' AS Codigo, 'Pago único' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'DUR';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'FAMDGS.VIDA' AS Codigo, 'Vida' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'FAMDGS.NOVIDA' AS Codigo, 'No vida' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'FAMDGS';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'FAMRAM.AU' AS Codigo, 'Automóviles' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'FAMRAM.HO' AS Codigo, 'Hogar' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'FAMRAM.DI' AS Codigo, 'Diversos' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'FAMRAM';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'GRUPLA.ACCIDENTESINDAXA' AS Codigo, 'Accidentes individuales AXA' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.AV-RECIBOS' AS Codigo, 'Avisos de recibos' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.CASETASRIEGOAXA' AS Codigo, 'Casetas de riego AXA' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.CSV' AS Codigo, 'Plantillas CSV' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.FACREC' AS Codigo, 'Facturas recibidas' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.FACTURAAG' AS Codigo, 'Facturas de agentes' AS Descripcion, 6 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.LIQVIA' AS Codigo, 'Liquidaciones de viajes' AS Descripcion, 7 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.PATINETES' AS Codigo, 'Patinetes' AS Descripcion, 8 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.POLIZASG' AS Codigo, 'Pólizas de seguros generales' AS Descripcion, 9 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.PRESUPUESTOTRACTORES' AS Codigo, 'Presupuesto de tractores' AS Descripcion, 10 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RCCABALLOS' AS Codigo, 'RC caballos' AS Descripcion, 11 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RCCOTOSCAZACASER' AS Codigo, 'RC cotos de caza CASER' AS Descripcion, 12 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RCMAQUINARIAAGRICOLA' AS Codigo, 'RC maquinaria agrícola' AS Descripcion, 13 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RCPERROS' AS Codigo, 'RC perros' AS Descripcion, 14 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RCSOCIOSCASER' AS Codigo, 'RC socios CASER' AS Descripcion, 15 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RCSOCIOSZURICH' AS Codigo, 'RC socios Zurich' AS Descripcion, 16 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.RECIBOS' AS Codigo, 'Recibos' AS Descripcion, 17 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.SALUDMAPFRE' AS Codigo, 'Salud MAPFRE' AS Descripcion, 18 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.TARIFICADORMAQUINARIA' AS Codigo, 'Tarificador de maquinaria' AS Descripcion, 19 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.TRACTORESAXA' AS Codigo, 'Tractores AXA' AS Descripcion, 20 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.TRACTORESEUROP' AS Codigo, 'Tractores Europ Assistance' AS Descripcion, 21 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.TRANSPORTESAXA' AS Codigo, 'Transportes AXA' AS Descripcion, 22 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.VENCRU' AS Codigo, 'Venta cruzada' AS Descripcion, 23 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.XLS' AS Codigo, 'Hojas XLS' AS Descripcion, 24 AS Orden, NULL AS V1
  UNION ALL SELECT 'GRUPLA.XLSX' AS Codigo, 'Hojas XLSX' AS Descripcion, 25 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'GRUPLA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'MODPOLAGRA.SUPERFICIE' AS Codigo, 'Superficie' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'MODPOLAGRA.PRODUCCION' AS Codigo, 'Producción' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'MODPOLAGRA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'PIVA.21' AS Codigo, '21 %' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'PIVA.10' AS Codigo, '10 %' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'PIVA.4' AS Codigo, '4 %' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'PIVA.0' AS Codigo, 'Exento' AS Descripcion, 4 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'PIVA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'SEXO.H' AS Codigo, 'Hombre' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'SEXO.M' AS Codigo, 'Mujer' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'SEXO.E' AS Codigo, 'Empresa' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'SEXO';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TCO.A' AS Codigo, 'Anual' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TCO.B' AS Codigo, 'Bimestral' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TCO.C' AS Codigo, 'Cuatrimestral' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'TCO.M' AS Codigo, 'Mensual' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'TCO.S' AS Codigo, 'Semestral' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'TCO.T' AS Codigo, 'Trimestral' AS Descripcion, 6 AS Orden, NULL AS V1
  UNION ALL SELECT 'TCO.U' AS Codigo, 'Pago único' AS Descripcion, 7 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TCO';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TEMAS.OFFICE2019COLORFUL' AS Codigo, 'Office 2019 Colorful' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TEMAS.OFFICE2010BLACK' AS Codigo, 'Office 2010 Black' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TEMAS';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TFVF.F1' AS Codigo, 'Factura completa' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TFVF.R1' AS Codigo, 'Factura rectificativa' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TFVF';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TGP.OTRAS' AS Codigo, 'Otras gestiones' AS Descripcion, 1 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TGP';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TGS-CLASE.CARTA' AS Codigo, 'Carta' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TGS-CLASE.LLAMADA' AS Codigo, 'Llamada' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TGS-CLASE.NOTA' AS Codigo, 'Nota' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TGS-CLASE';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TGS-DEST.AGENTE' AS Codigo, 'Agente' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TSG-DEST.AGENTE' AS Codigo, 'Agente' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TSG-DEST.CONTRARIO' AS Codigo, 'Contrario' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'TSG-DEST.TALLER' AS Codigo, 'Taller' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'TSG-DEST.TOMADOR' AS Codigo, 'Tomador' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'TSG-DEST.compania' AS Codigo, 'Compañía' AS Descripcion, 6 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TGS-DEST';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPDIR.CORREO' AS Codigo, 'Correspondencia' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPDIR.FISCAL' AS Codigo, 'Fiscal' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPDIR';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPP.AG' AS Codigo, 'Pago al agente' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPP.BA' AS Codigo, 'Domiciliación bancaria' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPP.CIA' AS Codigo, 'Pago en compañía' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPP.CTA' AS Codigo, 'Cuenta del cliente' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPP.FAE' AS Codigo, 'Facturación externa' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPP.PE' AS Codigo, 'Pago en efectivo' AS Descripcion, 6 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPP';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPREM.AG' AS Codigo, 'Remesa de agentes' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPREM.BA' AS Codigo, 'Remesa bancaria' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPREM';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPTRA.CONVENCIONAL' AS Codigo, 'Convencional' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPTRA.CICOS' AS Codigo, 'CICOS' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPTRA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TRC.E' AS Codigo, 'Emisión' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TRC.ES' AS Codigo, 'Extorno' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TRC.EX' AS Codigo, 'Suplemento' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'TRC.C' AS Codigo, 'Cartera' AS Descripcion, 4 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TRC';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TTVF.ALTA' AS Codigo, 'Alta' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TTVF.ANULACION' AS Codigo, 'Anulación' AS Descripcion, 2 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TTVF';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'SITR.1' AS Codigo, 'Pendiente de facturar' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'SITR.FA' AS Codigo, 'Facturado' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'SITR.RE' AS Codigo, 'Remesado' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'SITR.DB' AS Codigo, 'Devuelto por el banco' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'SITR.DC' AS Codigo, 'Descobrado' AS Descripcion, 5 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'SITR';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPFIC.ADJCOR' AS Codigo, 'Adjunto de correo' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.CAR' AS Codigo, 'Carta' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.DEVSEPA' AS Codigo, 'Devolución SEPA' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.DOCPOL' AS Codigo, 'Documento de póliza' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.EXPAGE' AS Codigo, 'Expediente de agente' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.FR' AS Codigo, 'Factura recibida' AS Descripcion, 6 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.GESSIN' AS Codigo, 'Gestión de siniestro' AS Descripcion, 7 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.OTROS' AS Codigo, 'Otros' AS Descripcion, 8 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.PLANTILLA' AS Codigo, 'Plantilla' AS Descripcion, 9 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.REMRSG' AS Codigo, 'Remesa de recibos' AS Descripcion, 10 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.SEPA3414' AS Codigo, 'Transferencia SEPA 34.14' AS Descripcion, 11 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPFIC.TGS' AS Codigo, 'Carta de tipo de gestión de siniestro' AS Descripcion, 12 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPFIC';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPLIQ.LIQUIDACION' AS Codigo, 'Liquidación' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPLIQ.DESCOBRO' AS Codigo, 'Descobro' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPLIQ.DEVUELTO' AS Codigo, 'Devuelto' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPLIQ';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'TIPLIQAG.LIQUIDACION' AS Codigo, 'Liquidación' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPLIQAG.REGUL' AS Codigo, 'Regularización' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'TIPLIQAG.LIQOBJ' AS Codigo, 'Liquidación por objetivos' AS Descripcion, 3 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'TIPLIQAG';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CONT.NUMGEN' AS Codigo, 'Número de generación contable' AS Descripcion, 1 AS Orden, 0 AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CONT';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CONTA.DIACUEN' AS Codigo, 'Días de cuenta' AS Descripcion, 1 AS Orden, 0 AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CONTA';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'CONF.0013' AS Codigo, 'Credenciales del servicio de Zurich (configurar)' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'CONF.EMAILCONTA' AS Codigo, 'Correo de contabilidad (configurar)' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'CONF.IBANR' AS Codigo, 'IBAN de remesas (configurar)' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'CONF.PIVA' AS Codigo, 'Porcentaje de IVA' AS Descripcion, 4 AS Orden, 21 AS V1
  UNION ALL SELECT 'CONF.VERCL' AS Codigo, 'Última versión del programa' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'CONF.VERIFACTU' AS Codigo, 'Verifactu activo' AS Descripcion, 6 AS Orden, 0 AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'CONF';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'DATEMP.CIF' AS Codigo, 'CIF de la empresa (configurar)' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'DATEMP.CPO' AS Codigo, 'Código postal (configurar)' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'DATEMP.DOMICILIO' AS Codigo, 'Domicilio (configurar)' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'DATEMP.IBANR' AS Codigo, 'IBAN de la empresa (configurar)' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'DATEMP.POBLACION' AS Codigo, 'Población (configurar)' AS Descripcion, 5 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'DATEMP';


INSERT INTO enumeraciones (Codigo, Descripcion, Orden, ValorNumerico1, idGrupoEnumeracion, Oculto, ValorNumerico2, ValorNumerico3, ValorNumerico4)
SELECT x.Codigo, x.Descripcion, x.Orden, x.V1, g.idGrupoEnumeracion, 0, 0, 0, 0
FROM (SELECT 'DECCORREDORES.MODELO02_1' AS Codigo, 'Modelo 02 apartado 1' AS Descripcion, 1 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO02_2' AS Codigo, 'Modelo 02 apartado 2' AS Descripcion, 2 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO02_3' AS Codigo, 'Modelo 02 apartado 3' AS Descripcion, 3 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO1.1_HORASTRTA' AS Codigo, 'Horas trabajadas' AS Descripcion, 4 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO1.1_MEDIOSPER' AS Codigo, 'Medios personales' AS Descripcion, 5 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO1.1_MPAFECTADOS' AS Codigo, 'Medios personales afectados' AS Descripcion, 6 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO1.1_SEDEPRO' AS Codigo, 'Sede profesional' AS Descripcion, 7 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO1.1_SUCURSAL' AS Codigo, 'Sucursal' AS Descripcion, 8 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO1.2' AS Codigo, 'Modelo 1.2' AS Descripcion, 9 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.MODELO2.1_POLIZASCOLEC' AS Codigo, 'Pólizas colectivas' AS Descripcion, 10 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.PERSONAENCARGADA' AS Codigo, 'Persona encargada' AS Descripcion, 11 AS Orden, NULL AS V1
  UNION ALL SELECT 'DECCORREDORES.SOCIO' AS Codigo, 'Socio' AS Descripcion, 12 AS Orden, NULL AS V1) x JOIN gruposenumeraciones g ON g.Grupo = 'DECCORREDORES';

-- Permissions the screens check (Utilidades.ObtienePermisos by Codigo); the group ADMINISTRADORES holds all of them.
INSERT INTO permisos (idPermiso, Codigo, permiso, Descripcion, activo) VALUES
  (1, 'AP.ADMINISTRADOR', 'Administrador', 'Acceso a AP.ADMINISTRADOR', 1),
  (2, 'AP.ADMINISTRADORES', 'Administradores', 'Acceso a AP.ADMINISTRADORES', 1),
  (3, 'AP.ADMINISTRATIVOS', 'Administrativos', 'Acceso a AP.ADMINISTRATIVOS', 1),
  (4, 'AP.AGENTES', 'Agentes', 'Acceso a AP.AGENTES', 1),
  (5, 'AP.BANCOS', 'Bancos', 'Acceso a AP.BANCOS', 1),
  (6, 'AP.CALIDAD', 'Calidad', 'Acceso a AP.CALIDAD', 1),
  (7, 'AP.COMPANIAS', 'Companias', 'Acceso a AP.COMPANIAS', 1),
  (8, 'AP.CONTABILIDAD', 'Contabilidad', 'Acceso a AP.CONTABILIDAD', 1),
  (9, 'AP.ENTIDADES', 'Entidades', 'Acceso a AP.ENTIDADES', 1),
  (10, 'AP.GRUPOSENUMERACIONES', 'Gruposenumeraciones', 'Acceso a AP.GRUPOSENUMERACIONES', 1),
  (11, 'AP.GRUPOSUSUARIOS', 'Gruposusuarios', 'Acceso a AP.GRUPOSUSUARIOS', 1),
  (12, 'AP.IMPORTACIONES', 'Importaciones', 'Acceso a AP.IMPORTACIONES', 1),
  (13, 'AP.PERMISOS', 'Permisos', 'Acceso a AP.PERMISOS', 1),
  (14, 'AP.PLANTILLAS', 'Plantillas', 'Acceso a AP.PLANTILLAS', 1),
  (15, 'AP.PROCESOS', 'Procesos', 'Acceso a AP.PROCESOS', 1),
  (16, 'AP.RAMOS', 'Ramos', 'Acceso a AP.RAMOS', 1),
  (17, 'AP.SEG-AGRARIOS', 'Seg-Agrarios', 'Acceso a AP.SEG-AGRARIOS', 1),
  (18, 'AP.SEG-CONTABILIDAD', 'Seg-Contabilidad', 'Acceso a AP.SEG-CONTABILIDAD', 1),
  (19, 'AP.SEG-GENERALES', 'Seg-Generales', 'Acceso a AP.SEG-GENERALES', 1),
  (20, 'AP.SINIESTROS-SG', 'Siniestros-Sg', 'Acceso a AP.SINIESTROS-SG', 1),
  (21, 'AP.USUARIOS', 'Usuarios', 'Acceso a AP.USUARIOS', 1),
  (22, 'SUPERUSUARIO', 'Superusuario', 'Acceso a SUPERUSUARIO', 1);

INSERT INTO gruposmenus (idGrupoMenu, Descripcion) VALUES (1, 'Menú completo');
INSERT INTO gruposusuarios (idGrupo, Nombre, Descripcion, idGrupoMenu) VALUES (1, 'ADMINISTRADORES', 'Administradores: todos los permisos y el menú completo', 1);
INSERT INTO autorizacionesgrupos (idPermiso, idGrupo, PermitirConsultas, PermitirNuevos, PermitirModificaciones, PermitirEliminaciones, PermitirExportar, PermitirImpresiones, OtrosPermisos)
SELECT idPermiso, 1, 1, 1, 1, 1, 1, 1, 1 FROM permisos;

-- Menu (dxwInicio.GeneraGruposNavegacion): one parent per area, one child per job the menu opens; Accion as Comando.vb parses it.
INSERT INTO menus (idMenus, idGrupoMenu, idMenuPadre, idPermiso, Texto, Accion, Orden, MostrarEnPanel) VALUES
  (1, 1, NULL, NULL, 'Administración', '', 1, 1),
  (2, 1, NULL, NULL, 'Datos maestros', '', 2, 1),
  (3, 1, NULL, NULL, 'Pólizas', '', 3, 1),
  (4, 1, NULL, NULL, 'Recibos', '', 4, 1),
  (5, 1, NULL, NULL, 'Cobros y compañías', '', 5, 1),
  (6, 1, NULL, NULL, 'Agentes', '', 6, 1),
  (7, 1, NULL, NULL, 'Siniestros', '', 7, 1),
  (8, 1, NULL, NULL, 'Agrario', '', 8, 1),
  (9, 1, NULL, NULL, 'Contabilidad', '', 9, 1),
  (10, 1, NULL, NULL, 'DGS', '', 10, 1),
  (11, 1, NULL, NULL, 'Listados', '', 11, 1),
  (12, 1, 1, NULL, 'Cambio de contraseña', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucCambioContrasenna</PAR>', 1, 1),
  (13, 1, 1, 21, 'Usuarios', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucUsuarios</PAR>', 2, 1),
  (14, 1, 1, 11, 'Grupos de usuarios', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucGruposUsuarios</PAR>', 3, 1),
  (15, 1, 1, 13, 'Permisos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPermisos</PAR>', 4, 1),
  (16, 1, 1, 10, 'Enumeraciones', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucGruposEnumeraciones</PAR>', 5, 1),
  (17, 1, 1, 14, 'Plantillas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPlantillas</PAR>', 6, 1),
  (18, 1, 1, 15, 'Procesos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucProcesos</PAR>', 7, 1),
  (19, 1, 1, 6, 'Departamentos (calidad)', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDepartamentos</PAR>', 8, 1),
  (20, 1, 2, 4, 'Agentes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucAgentes</PAR>', 1, 1),
  (21, 1, 2, 7, 'Compañías', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucCompanias</PAR>', 2, 1),
  (22, 1, 2, 16, 'Ramos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRamos</PAR>', 3, 1),
  (23, 1, 2, 16, 'Ramos DGS', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRamosDGS</PAR>', 4, 1),
  (24, 1, 2, 9, 'Entidades', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucEntidades</PAR>', 5, 1),
  (25, 1, 2, 9, 'Clientes sin póliza de auto', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucEntidades</PAR><OPAR>listadoclientesnoauto</OPAR>', 6, 1),
  (26, 1, 2, 17, 'Líneas agrarias', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLineas</PAR>', 7, 1),
  (27, 1, 2, 5, 'Bancos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucBancos</PAR>', 8, 1),
  (28, 1, 2, 8, 'Series de facturas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucSeriesFacturas</PAR>', 9, 1),
  (29, 1, 2, 20, 'Tipos de gestión de siniestros', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucTiposGestionSiniestros</PAR>', 10, 1),
  (30, 1, 3, 19, 'Pólizas S.G.', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPolizasSG</PAR>', 1, 1),
  (31, 1, 3, 19, 'Promoción CASER 2019-12', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPolizasSG</PAR><OPAR>listadoofertacaser201912</OPAR>', 2, 1),
  (32, 1, 3, 19, 'Pólizas sin recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPolizasSGSinRecibos</PAR>', 3, 1),
  (33, 1, 3, 19, 'Pólizas de pago único', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPolizasPagoUnico</PAR>', 4, 1),
  (34, 1, 3, 19, 'Corrección de pólizas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucCorreccionPolizas</PAR>', 5, 1),
  (35, 1, 3, 19, 'Pólizas pagadas en compañía', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucComprobacionPolPagCIA</PAR>', 6, 1),
  (36, 1, 3, 19, 'Documentación de pólizas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDocumentosPolizasSG</PAR>', 7, 1),
  (37, 1, 3, 19, 'Documentación de pólizas de baja', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDocumentosPolizasBaja</PAR>', 8, 1),
  (38, 1, 3, 12, 'Importación de pólizas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucImportacionPolizas</PAR>', 9, 1),
  (39, 1, 3, 19, 'Venta cruzada (correo)', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucVentaCruzada</PAR>', 10, 1),
  (40, 1, 3, 19, 'Venta cruzada (SMS)', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucVentaCruzada</PAR><OPAR>SMS</OPAR>', 11, 1),
  (41, 1, 3, 19, 'Excel de pólizas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucExcelPolizas</PAR>', 12, 1),
  (42, 1, 3, 19, 'Excel con agente', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucExcelConAgente</PAR>', 13, 1),
  (43, 1, 3, 19, 'Excel con IBAN', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucExcelConIBAN</PAR>', 14, 1),
  (44, 1, 3, 19, 'Excel de recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucExcelRecibos</PAR>', 15, 1),
  (45, 1, 3, 19, 'Actualizar asegurados desde Excel', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucActAseguradosDesdeExcel</PAR>', 16, 1),
  (46, 1, 3, 19, 'Correo de mandatos SEPA no recibidos', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraEmailsMandatosSinRecibir</SUB>', 17, 1),
  (47, 1, 3, 19, 'Bono Zurich 2020-05: rellenar Excel', '<CLASE>ProcesosYListados</CLASE><SUB>EstableceEmailyTelefonoBonoZurich_2020_05</SUB>', 18, 1),
  (48, 1, 3, 19, 'Bono Zurich 2020-05: actualizar BD', '<CLASE>ProcesosYListados</CLASE><SUB>EstableceEmailyTelefonoBonoZurich_2020_05_EN_BD</SUB>', 19, 1),
  (49, 1, 3, 19, 'Situación de recibos AXA', '<CLASE>ProcesosYListados</CLASE><SUB>EstableceSituacionExcelAXA</SUB>', 20, 1),
  (50, 1, 3, 8, 'Excel para el consejo', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucExcelConsejoCierreAno</PAR>', 21, 1),
  (51, 1, 4, 19, 'Recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRecibos</PAR>', 1, 1),
  (52, 1, 4, 12, 'Importación de recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucImportacionRecibos</PAR>', 2, 1),
  (53, 1, 4, 12, 'Incorporar recibos Patria Hispania', '<CLASE>ProcesosYListados</CLASE><SUB>IncorporaRecibosPatriaHispania</SUB>', 3, 1),
  (54, 1, 4, 8, 'Regularizar recibos desde Excel', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRegularizaRecibosDesdeExcel</PAR>', 4, 1),
  (55, 1, 4, 19, 'Recibos duplicados', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRecibosDuplicados</PAR>', 5, 1),
  (56, 1, 4, 19, 'Recibos pendientes en oficina', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRecibosPendientesOficina</PAR>', 6, 1),
  (57, 1, 4, 19, 'Comparativa con el año anterior', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucComparativaAnnoAnterior</PAR>', 7, 1),
  (58, 1, 4, 3, 'Comunicaciones con agentes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucComunicacionesConAgentes</PAR><OPAR>Correo_Solicitud_Datos_Asegurados</OPAR>', 8, 1),
  (59, 1, 4, 19, 'Repetir cartas de remesa', '<CLASE>ProcesosYListados</CLASE><SUB>RepiteCartaRemesa</SUB>', 9, 1),
  (60, 1, 4, 19, 'Repetir cartas de imperativo', '<CLASE>ProcesosYListados</CLASE><SUB>RepiteCartaImperativo</SUB>', 10, 1),
  (61, 1, 4, 19, 'Repetir cartas de baja', '<CLASE>ProcesosYListados</CLASE><SUB>RepiteCartaBaja</SUB>', 11, 1),
  (62, 1, 4, 19, 'Repetir cartas de devueltos', '<CLASE>ProcesosYListados</CLASE><SUB>RepiteCartaDevueltos</SUB>', 12, 1),
  (63, 1, 4, 8, 'Amortización de recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucAmortizacionesRecibos</PAR>', 13, 1),
  (64, 1, 4, 8, 'Resumen de amortizaciones', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucResumenAmortizacionesEF</PAR>', 14, 1),
  (65, 1, 4, 18, 'Mensajes SMS', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucMensajes</PAR>', 15, 1),
  (66, 1, 5, 8, 'Facturación de recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucFacturacionRecibos</PAR>', 1, 1),
  (67, 1, 5, 8, 'Remesa de recibos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRemesaRecibos</PAR>', 2, 1),
  (68, 1, 5, 8, 'Remesas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRemesas</PAR>', 3, 1),
  (69, 1, 5, 8, 'Agrupaciones de recibos SEPA', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucAgrupacionesRecibosSEPA</PAR>', 4, 1),
  (70, 1, 5, 8, 'Devolución SEPA', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDevolucionSepa</PAR>', 5, 1),
  (71, 1, 5, 8, 'Asiento de devueltos de banco', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucAsiDevueltosBanco</PAR>', 6, 1),
  (72, 1, 5, 8, 'Remesa de recibos a agentes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRemesaRecibosAgentes</PAR>', 7, 1),
  (73, 1, 5, 8, 'Apuntes de contado', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucGeneraApuntesContado</PAR>', 8, 1),
  (74, 1, 5, 8, 'Liquidación a compañías', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionCompania</PAR>', 9, 1),
  (75, 1, 5, 8, 'Descobros a compañías', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDescobrosCia</PAR>', 10, 1),
  (76, 1, 5, 8, 'Devolución de recibos a compañías', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDevolucionesACias</PAR>', 11, 1),
  (77, 1, 5, 8, 'Liquidaciones a compañías', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionesCompannias</PAR>', 12, 1),
  (78, 1, 5, 8, 'Pago de liquidaciones a compañías', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPagosLiquidacionesCias</PAR>', 13, 1),
  (79, 1, 5, 8, 'Transferencia de extornos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucGeneraTransferenciaExtornos</PAR>', 14, 1),
  (80, 1, 5, 8, 'Contabilizar recibos con pago en agente', '<CLASE>ProcesosYListados</CLASE><SUB>EstableceFechaPagoRecibosAG</SUB>', 15, 1),
  (81, 1, 6, 8, 'Liquidación a agentes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionAAgentes</PAR>', 1, 1),
  (82, 1, 6, 8, 'Liquidación a agentes (agrario)', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionAAgentesAgrario</PAR>', 2, 1),
  (83, 1, 6, 8, 'Liquidaciones de agentes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionesAgentes</PAR>', 3, 1),
  (84, 1, 6, 8, 'Liquidaciones agrario', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionesAAgentesAgrario</PAR>', 4, 1),
  (85, 1, 6, 8, 'Recálculo de comisiones', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRecalculaComisionAgentes</PAR>', 5, 1),
  (86, 1, 7, 20, 'Siniestros S.G.', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucSiniestros</PAR>', 1, 1),
  (87, 1, 7, 20, 'Siniestros EIAC', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucSiniestrosEiac</PAR>', 2, 1),
  (88, 1, 8, 17, 'Pólizas agrarias', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPolizasAgrario</PAR>', 1, 1),
  (89, 1, 8, 17, 'Comisiones de pólizas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucComisionesPolizas</PAR>', 2, 1),
  (90, 1, 8, 17, 'Informe agrario', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucInformeAgrario</PAR>', 3, 1),
  (91, 1, 8, 17, 'Pólizas por plan', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucListadoPolAgrAgePlan</PAR>', 4, 1),
  (92, 1, 8, 17, 'Cartera agraria', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucCarteraAgr</PAR>', 5, 1),
  (93, 1, 8, 17, 'Pólizas por agente', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucListadoPolAgrAge</PAR>', 6, 1),
  (94, 1, 9, 8, 'Ejercicios contables', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucEjerciciosContables</PAR>', 1, 1),
  (95, 1, 9, 8, 'Plan de cuentas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucCuentas</PAR>', 2, 1),
  (96, 1, 9, 8, 'Diarios', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucDiarios</PAR>', 3, 1),
  (97, 1, 9, 8, 'Apuntes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucApuntes</PAR>', 4, 1),
  (98, 1, 9, 8, 'Asientos modelo', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucAsientosModelos</PAR>', 5, 1),
  (99, 1, 9, 8, 'Conceptos de apuntes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucConceptosApuntes</PAR>', 6, 1),
  (100, 1, 9, 8, 'Balance de sumas y saldos', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucBalanceSumasYSaldos</PAR>', 7, 1),
  (101, 1, 9, 8, 'Informes contables', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucInformesContables</PAR>', 8, 1),
  (102, 1, 9, 8, 'Extractos bancarios', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucExtractosBancarios</PAR>', 9, 1),
  (103, 1, 9, 3, 'Cajas', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucCajas</PAR>', 10, 1),
  (104, 1, 9, 3, 'Movimientos de caja', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucMovimientosCaja</PAR>', 11, 1),
  (105, 1, 9, 3, 'Facturas de proveedores', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucFacturasRecibidas</PAR>', 12, 1),
  (106, 1, 9, 3, 'Liquidaciones de viajes', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucLiquidacionesViajes</PAR>', 13, 1),
  (107, 1, 10, 8, 'Estadísticas DGS', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucEstadisticasDGS</PAR>', 1, 1),
  (108, 1, 10, 8, 'Declaración anual de corredores', '<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucEstadisticasDGSXML</PAR>', 2, 1),
  (109, 1, 11, 8, 'Producción por agentes', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelProduccionEFAgentes</SUB>', 1, 1),
  (110, 1, 11, 8, 'Producción red propia', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelProduccionEFSeltefen</SUB>', 2, 1),
  (111, 1, 11, 8, 'Producción por compañías', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelProduccionEFCompanias</SUB>', 3, 1),
  (112, 1, 11, 8, 'Sobrecomisiones', '<CLASE>ProcesosYListados</CLASE><SUB>ListadoSobrecomisionesEF</SUB>', 4, 1),
  (113, 1, 11, 8, 'Liquidado a agentes por trimestre', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelLiquidadoAgentesEF</SUB>', 5, 1),
  (114, 1, 11, 8, 'Cuadro de mando', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelCMI</SUB>', 6, 1),
  (115, 1, 11, 8, 'Exportación de recibos a PowerBI', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraListadoRecibosPowerBI</SUB>', 7, 1),
  (116, 1, 11, 8, 'Exportación de pólizas a PowerBI', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraListadoPolizasPowerBI</SUB>', 8, 1),
  (117, 1, 11, 19, 'Pólizas sin recibo en vigor', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelPolizasAltaSinReciboEnVigor</SUB>', 9, 1),
  (118, 1, 11, 19, 'Pólizas duplicadas (no auto)', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelPolizasNoAutoDuplicadas</SUB>', 10, 1),
  (119, 1, 11, 19, 'Pólizas con matrícula duplicada', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelPolizasMatriculaDuplicada</SUB>', 11, 1),
  (120, 1, 11, 19, 'Recibos de baja por suplemento', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelRecibosUltimaBajaSupl</SUB>', 12, 1),
  (121, 1, 11, 19, 'Pólizas de baja por suplemento', '<CLASE>ProcesosYListados</CLASE><SUB>GeneraExcelPolizasBajaSupl</SUB>', 13, 1),
  (122, 1, NULL, NULL, 'Salir', '', 12, 1),
  (123, 1, 122, NULL, 'Salir del programa', '<CLASE>FuncionesDinamicas</CLASE><SUB>Salir</SUB>', 1, 1);

-- Journal concepts, invoice series and mail accounts the jobs take by code.
INSERT INTO conceptosapuntes (Codigo, Concepto) VALUES ('001', 'FACTURACIÓN DE RECIBOS'), ('002', 'COMISIONES DE RECIBOS'), ('005', 'REMESA DE RECIBOS'), ('006', 'DEVOLUCIÓN DE RECIBOS'), ('007', 'LIQUIDACIÓN COMPAÑÍA'), ('008', 'COMISIONES COMPAÑÍA'), ('013', 'LIQUIDACIÓN AGENTES'), ('014', 'RETENCIONES IRPF'), ('028', 'PAGO A AGENTES');
INSERT INTO seriesfacturas (Serie, Descripcion) VALUES ('01', 'Facturas de agentes con IVA'), ('02', 'Facturas de agentes sin IVA');
INSERT INTO cuentascorreo (Codigo, Descripcion, UsaSSL) VALUES ('SEG.GENERALES', 'Seguros generales (configurar)', 1), ('SEG.AGRARIOS', 'Seguros agrarios (configurar)', 1), ('TORVATIX', 'Envío de SMS (configurar)', 1);

-- h12b: the phases of policies as the insurers' EIAC files write them (dsc.FasesPolizas, read at log-in for the
-- policy import); the codes are the owner's to enter (ucGruposEnumeraciones), as FASP.<code>.
INSERT INTO gruposenumeraciones (Grupo, Descripcion, Oculto) VALUES ('FASP', 'Fases de pólizas (configurar)', 0);
