-- Messages of GUIState: domain 1 main window, 2 connection, 3 insurance split
CREATE TABLE Message (Domain INTEGER NOT NULL, Number INTEGER NOT NULL, Text TEXT NOT NULL, PRIMARY KEY (Domain, Number));
INSERT INTO Message (Domain, Number, Text) VALUES
 (1, 0, 'Etats de la station'),
 (1, 1, 'Répartition'),
 (1, 2, 'Répartition des assurances par organisme'),
 (1, 3, 'Assurances par caisse'),
 (1, 4, 'Tarification'),
 (1, 5, 'Tarifs des répartitions par organismes'),
 (1, 6, 'Tarifs des titres'),
 (1, 7, 'Quitter'),
 (2, 0, 'Connexion'),
 (2, 1, '&OK'),
 (2, 2, '&Annuler'),
 (2, 3, '&Mot de passe :'),
 (2, 4, 'Code &utilisateur :'),
 (2, 5, 'Code &exploitant :'),
 (2, 6, 'Utilisateur'),
 (2, 7, 'Utilisateur ou mot de passe incorrect'),
 (3, 0, 'Station - tous droits réservés');
