CREATE TABLE TE_Accounts (
	ID int NOT NULL PRIMARY KEY,
	Login nvarchar(50) NOT NULL,
	Passwort nvarchar(50) NOT NULL,
	VollerName nvarchar(100) NOT NULL,
	Buero nvarchar(100) NOT NULL
);
CREATE TABLE TE_Arten (
	ID int NOT NULL PRIMARY KEY,
	NameDeutsch nvarchar(255),
	NameLatein nvarchar(255),
	SE nvarchar(255)
);
CREATE TABLE TE_Beobachtungen (
	ID int IDENTITY (1,1) PRIMARY KEY,
	Anzahl int,
	ArtID int,
	Datum nvarchar(10),
	Fundort nvarchar(255),
	Gruppe nvarchar(255),
	Kartierbogen int,
	Mitarbeiter int,
	ProjektNr int,
	SE nvarchar(255),
	Sonstiges nvarchar(50),
	Stadium nvarchar(255),
	Verhalten nvarchar(255),
	Vorlaeufiger_Fundort nvarchar(255),
	Vorlaeufiger_Beschreibung nvarchar(4000)
);
CREATE TABLE TE_Fundorte (
	ID int NOT NULL PRIMARY KEY,
	ProjektNr int NOT NULL,
	Text nvarchar(255) NOT NULL
);
CREATE TABLE TE_Gruppen (
	ID int IDENTITY (1,1) PRIMARY KEY,
	Text nvarchar(255) NOT NULL
);
CREATE TABLE TE_Kartierboegen (
	ID int IDENTITY (1,1) PRIMARY KEY,
	Nr int,
	Bemerkung nvarchar(4000),
	Datum nvarchar(10),
	Fundort nvarchar(255),
	Gruppe nvarchar(255),
	Mitarbeiter int,
	Projekt int,
	Vorlaeufig int
);
CREATE TABLE TE_Projekte (
	Nr int NOT NULL PRIMARY KEY,
	Text nvarchar(255) NOT NULL
);
CREATE TABLE TE_SE (
	ID int IDENTITY (1,1) PRIMARY KEY,
	Name nvarchar(255) NOT NULL,
	Gruppe nvarchar(255) NOT NULL
);
CREATE TABLE TE_Stadium_Verhalten (
	ID int IDENTITY (1,1) PRIMARY KEY,
	Stadium nvarchar(255) NOT NULL,
	Verhalten nvarchar(255) NOT NULL,
	SE nvarchar(255) NOT NULL
);
CREATE TABLE TE_Synonyme (
	ID int IDENTITY (1,1) PRIMARY KEY,
	Text nvarchar(255) NOT NULL,
	Synonymtyp nvarchar(255) NOT NULL,
	ArtID int NOT NULL
);
CREATE TABLE TE_Synonymtypen (
	ID int IDENTITY (1,1) PRIMARY KEY,
	Name nvarchar(255) NOT NULL
)
