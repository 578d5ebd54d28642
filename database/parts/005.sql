-- Parte 005: la configuración del envío de correo (por SMTP; ApiKey y Sender de SendGrid; Credentials y NameApp del cliente OAuth de Google).
INSERT INTO dbCONFIG99 (SendingMethod, Credentials, NameApp, ApiKey, Sender)
VALUES ('SMTP', '{"installed":{"client_id":"minetra","client_secret":"minetra"}}', 'MINETRA', 'SG.minetra', 'sistema@minetra.test');
