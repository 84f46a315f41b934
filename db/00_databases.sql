-- One MariaDB database per SQL Server schema the code calls, and the database-level properties
-- of each of the code's SQL Server databases (read by the schema-version checkers).
CREATE DATABASE IF NOT EXISTS progs;
CREATE DATABASE IF NOT EXISTS dbo;
CREATE DATABASE IF NOT EXISTS muse;
CREATE DATABASE IF NOT EXISTS octave;
CREATE DATABASE IF NOT EXISTS sqlserver;

CREATE TABLE IF NOT EXISTS sqlserver.extended_properties (
    database_name VARCHAR(128) NOT NULL,
    name VARCHAR(128) NOT NULL,
    value VARCHAR(256) NULL,
    PRIMARY KEY (database_name, name)
);

REPLACE INTO sqlserver.extended_properties (database_name, name, value) VALUES
    ('EdeNew', 'DB_Version', '41'), ('EdeNew', 'DtMaj_Version', '2024-01-01'),
    ('InterServicesNew', 'DB_Version', '11'), ('InterServicesNew', 'DtMaj_Version', '2024-01-01'),
    ('Elevage', 'DB_Version', '24'), ('Elevage', 'DtMaj_Version', '2024-01-01'),
    ('InfraElevage', 'DB_Version', '13'), ('InfraElevage', 'DtMaj_Version', '2024-01-01'),
    ('ArsoeIpg', 'DB_Version', '20'), ('ArsoeIpg', 'DtMaj_Version', '2024-01-01'),
    ('ArsoeIpg2', 'DB_Version', '8'), ('ArsoeIpg2', 'DtMaj_Version', '2024-01-01'),
    ('ArsoePerf', 'DB_Version', '11'), ('ArsoePerf', 'DtMaj_Version', '2024-01-01'),
    ('ArsoeCpb', 'DB_Version', '5'), ('ArsoeCpb', 'DtMaj_Version', '2024-01-01');
