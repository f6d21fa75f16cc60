-- The site's database: its users, their cart items (submitted once they have a SubmissionID) and their website profiles
CREATE TABLE Users (UserID INTEGER PRIMARY KEY, LoginName TEXT NOT NULL UNIQUE, UniqueIdentifierID INTEGER NOT NULL,
    FirstName TEXT, LastName TEXT, Address TEXT, ApartmentSuite TEXT, City TEXT, State TEXT, Zip TEXT, Phone TEXT);
CREATE TABLE CartItems (CartID INTEGER PRIMARY KEY, UserID INTEGER NOT NULL REFERENCES Users, ClientID INTEGER NOT NULL,
    PurchaseDate TEXT, SubmissionID INTEGER, SubmissionDate TEXT);
CREATE TABLE Profiles (LoginName TEXT PRIMARY KEY, CartID INTEGER NOT NULL, SubmissionID INTEGER NOT NULL);
